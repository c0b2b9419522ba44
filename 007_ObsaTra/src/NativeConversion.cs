/// <summary>
/// Translates native SDK results to managed form: ToResultCode maps each native result value to its
/// same-named managed code, and ToManagedString copies text out of a native std::basic_string by
/// reading its memory directly.
/// </summary>
internal static class NativeConversion {
    internal static ObsaTra.ResultCode ToResultCode(ValnebexSDKClientCPP.ResultCode.Enum i_Result) {
        switch (i_Result) {
        case ValnebexSDKClientCPP.ResultCode.Enum.Success:
            return ObsaTra.ResultCode.Success;
        case ValnebexSDKClientCPP.ResultCode.Enum.NotConnected:
            return ObsaTra.ResultCode.NotConnected;
        case ValnebexSDKClientCPP.ResultCode.Enum.RequestTimedOut:
            return ObsaTra.ResultCode.RequestTimedOut;
        case ValnebexSDKClientCPP.ResultCode.Enum.ReplyParsingError:
            return ObsaTra.ResultCode.ReplyParsingError;
        case ValnebexSDKClientCPP.ResultCode.Enum.ApplicationError:
            return ObsaTra.ResultCode.ApplicationError;
        case ValnebexSDKClientCPP.ResultCode.Enum.InvalidFrameNumber:
            return ObsaTra.ResultCode.InvalidFrameNumber;
        case ValnebexSDKClientCPP.ResultCode.Enum.ConversionError:
            return ObsaTra.ResultCode.ConversionError;
        case ValnebexSDKClientCPP.ResultCode.Enum.ExpectedOneFrame:
            return ObsaTra.ResultCode.ExpectedOneFrame;
        // Any native value without a case here yields UnknownStatus rather than throwing.
        default:
            return ObsaTra.ResultCode.UnknownStatus;
        }
    }

    internal static unsafe string ToManagedString(std.basic_string* i_rString) {
        sbyte* text = (sbyte*)i_rString;
        // When the 32-bit field at byte offset 20 is at least 16, the first field points to the
        // characters; otherwise they sit inline.
        uint capacity = *(uint*)((byte*)i_rString + 20);
        if (capacity >= 16u) {
            text = *(sbyte**)i_rString;
        }
        // Copying stops at the first zero byte, so an embedded zero truncates the result.
        return new string(text);
    }
}
