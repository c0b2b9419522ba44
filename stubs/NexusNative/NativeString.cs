// Stand-in for the native client library's string type (std.basic_string, 24 bytes) and result codes.
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace ValnebexSDKClientCPP
{
    public static class ResultCode
    {
        public enum Enum
        {
            Success, NotConnected, RequestTimedOut, ReplyParsingError, ApplicationError,
            InvalidFrameNumber, ConversionError, ExpectedOneFrame
        }
    }
}

namespace std
{
    /// <summary>Characters inline (bytes 0-15) when shorter than 16, else a pointer at byte 0;
    /// the length is at byte 16 and the capacity at byte 20.</summary>
    [StructLayout(LayoutKind.Sequential, Size = 24)]
    public unsafe struct basic_string
    {
        private fixed byte m_Bytes[24];

        /// <summary>Writes text into this string; long text goes to a block added to owned.</summary>
        internal static void Write(basic_string* target, string text, System.Collections.Generic.List<IntPtr> owned)
        {
            byte[] bytes = Encoding.Default.GetBytes(text ?? "");
            byte* b = (byte*)target;
            for (int i = 0; i < 24; i++) b[i] = 0;
            byte* chars = b;
            uint capacity = 15;
            if (bytes.Length >= 16)
            {
                IntPtr block = Marshal.AllocHGlobal(bytes.Length + 1);
                owned.Add(block);
                chars = (byte*)block;
                *(byte**)b = chars;
                capacity = (uint)bytes.Length;
            }
            Marshal.Copy(bytes, 0, (IntPtr)chars, bytes.Length);
            chars[bytes.Length] = 0;
            *(uint*)(b + 16) = (uint)bytes.Length;
            *(uint*)(b + 20) = capacity;
        }
    }
}
