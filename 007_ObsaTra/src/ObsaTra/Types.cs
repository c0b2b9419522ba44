/*
 * Shared status codes, the Output_Result base that every result class extends, and plain holders
 * for parameters, force plates and eye trackers. Output_GetCommandInfo reads command inputs and
 * outputs from two-column string tables.
 */
namespace ObsaTra
{
    public enum ResultCode : int
    {
        /// <summary>
        /// Only Success counts as success for Error(); UnknownStatus (1) and every 1000-range code
        /// are errors.
        /// </summary>
        Success = 0,
        UnknownStatus = 1,
        NotConnected = 1000,
        RequestTimedOut = 1001,
        ReplyParsingError = 1002,
        ApplicationError = 1003,
        InvalidFrameNumber = 1004,
        ConversionError = 1005,
        ExpectedOneFrame = 1006,
    }

    public class Type_Parameter
    {
        /// <summary>
        /// Value is stored as a string whatever kind of value it represents.
        /// </summary>
        public string Name;
        public string Value;
    }

    public class ForcePlate
    {
        /// <summary>
        /// Pose and bound arrays have no length enforced here.
        /// </summary>
        public float[] WorldT;
        public float[] WorldR;
        public float[] LocalT;
        public float[] LocalR;
        public float[] LowerBounds;
        public float[] UpperBounds;
        public string Context;
    }

    public class EyeTracker
    {
        public string SubjectName;
        public string SegmentName;
        public float[] EyePoseT;
        public float[] EyePoseR;
        public float[] Offset;
    }

    /// <summary>
    /// Base class of all request results.
    /// </summary>
    public class Output_Result
    {
        public ResultCode Result;
        public string ResultString;

        public bool Error()
        {
            // An enum can hold any int, so an unnamed code such as 7 also makes Error() return
            // true.
            return Result != ResultCode.Success;
        }
    }

    public class Output_GetCommandInfo : Output_Result
    {
        public string Name;
        public string Description;
        /// <summary>
        /// Each row is one entry, with the name in column 0 and the description in column 1.
        /// </summary>
        public string[,] Inputs;
        public string[,] Outputs;

        public uint InputCount()
        {
            // Length of a 2D array is rows times columns, so with two columns halving gives the
            // row count: a 3-by-2 table has Length 6 and returns 3. A null Inputs throws
            // NullReferenceException.
            return (uint)(Inputs.Length / 2);
        }

        public string InputName(uint index)
        {
            // The index is cast to int, and an index past the last row throws
            // IndexOutOfRangeException.
            return Inputs[(int)index, 0];
        }

        public string InputDescription(uint index)
        {
            return Inputs[(int)index, 1];
        }

        public uint OutputCount()
        {
            // Same halving as InputCount, applied to the Outputs table.
            return (uint)(Outputs.Length / 2);
        }

        public string OutputName(uint index)
        {
            return Outputs[(int)index, 0];
        }

        public string OutputDescription(uint index)
        {
            return Outputs[(int)index, 1];
        }
    }
}
