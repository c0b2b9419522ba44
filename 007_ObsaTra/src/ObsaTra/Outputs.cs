/*
 * Result containers, one class per kind of request, each deriving from Output_Result so that
 * Result, ResultString and Error() travel with the request-specific payload. A caller checks
 * Error() first and reads the public fields only after that check. The classes hold data only:
 * there are no constructors, checks or methods, so arrays and strings stay null and numbers stay
 * zero unless something assigns them. Related arrays such as X, Y and Z are separate fields, and
 * nothing here keeps their lengths in step.
 */
namespace ObsaTra
{
    public class Output_GetAnalysisParam : Output_Result
    {
        /// <summary>
        /// A float cannot be null and defaults to 0, so HasValue is the only field here that can
        /// mark Value as unset rather than genuinely 0.
        /// </summary>
        public float Value;
        public bool HasValue;
    }

    public class Output_GetAnalysisParamDetails : Output_Result
    {
        /// <summary>
        /// Same Value and HasValue pairing as the plain variant, with Unit as an extra string that
        /// stays null unless assigned.
        /// </summary>
        public float Value;
        public string Unit;
        public bool HasValue;
    }

    public class Output_GetAnalysisParamNames : Output_Result
    {
        public string[] Names;
    }

    /// <summary>
    /// This class and the AtFrame and ForFrame variants have identical fields but are unrelated
    /// types apart from Output_Result, so a value of one cannot be assigned to a variable of
    /// another.
    /// </summary>
    public class Output_GetDeviceChannel : Output_Result
    {
        public double[] Data;
        public bool Ready;
        public double Rate;
    }

    public class Output_GetDeviceChannelAtFrame : Output_Result
    {
        public double[] Data;
        public bool Ready;
        public double Rate;
    }

    public class Output_GetDeviceChannelForFrame : Output_Result
    {
        public double[] Data;
        public bool Ready;
        public double Rate;
    }

    public class Output_GetDeviceChannelIDFromName : Output_Result
    {
        public uint ChannelID;
    }

    public class Output_GetDeviceDetails : Output_Result
    {
        public string Name;
        public string Type;
        public double Rate;
        public uint[] DeviceOutputIDs;
        /// <summary>
        /// Both device-specific fields are references that stay null unless set, so code reading
        /// them must allow for null.
        /// </summary>
        public ForcePlate m_ForcePlate;
        public EyeTracker m_EyeTracker;
    }

    public class Output_GetDeviceIDFromName : Output_Result
    {
        public uint DeviceID;
    }

    public class Output_GetDeviceIDs : Output_Result
    {
        public uint[] IDs;
    }

    public class Output_GetDeviceNames : Output_Result
    {
        public string[] Names;
    }

    public class Output_GetDeviceOutputDetails : Output_Result
    {
        public string Name;
        public bool Ready;
        public string UnitName;
        public string Type;
        /// <summary>
        /// ChannelIDs and ChannelNames are independent arrays; nothing in the class ties their
        /// lengths or orders together.
        /// </summary>
        public uint[] ChannelIDs;
        public string[] ChannelNames;
    }

    public class Output_GetDeviceOutputIDFromName : Output_Result
    {
        public uint DeviceOutputID;
    }

    public class Output_GetEvents : Output_Result
    {
        /// <summary>
        /// Frame numbers are uint and offsets double, held in separate arrays whose lengths are not
        /// checked against each other.
        /// </summary>
        public uint[] FrameNumbers;
        public double[] FrameOffsets;
    }

    public class Output_GetJointDetails : Output_Result
    {
        public string Parent;
        public string Child;
    }

    public class Output_GetJointNames : Output_Result
    {
        public string[] Names;
    }

    public class Output_GetMarkerNames : Output_Result
    {
        public string[] Names;
    }

    public class Output_GetModelOutput : Output_Result
    {
        /// <summary>
        /// Data is a jagged array, so each inner array can have its own length and any of them may
        /// be null.
        /// </summary>
        public double[][] Data;
        public bool[] E;
    }

    public class Output_GetModelOutputAtFrame : Output_Result
    {
        /// <summary>
        /// Single-frame form of the result above: one double array and one flag instead of arrays
        /// of them.
        /// </summary>
        public double[] Data;
        public bool E;
    }

    public class Output_GetModelOutputDetails : Output_Result
    {
        public string GroupName;
        public string[] ComponentNames;
        public string[] QuantityTypes;
    }

    public class Output_GetModelOutputNames : Output_Result
    {
        public string[] Names;
    }

    public class Output_GetRootSegment : Output_Result
    {
        public string SegmentName;
    }

    public class Output_GetSegmentDetails : Output_Result
    {
        public string Parent;
        public string[] Children;
        public string[] Markers;
    }

    public class Output_GetSegmentNames : Output_Result
    {
        public string[] Names;
    }

    public class Output_GetServerInfo : Output_Result
    {
        public string Program;
        /// <summary>
        /// The version is split into three uints, so versions are compared field by field in order:
        /// 2.10.0 is newer than 2.9.5 because Minor 10 is greater than 9, which a string comparison
        /// would get wrong.
        /// </summary>
        public uint MajorVersion;
        public uint MinorVersion;
        public uint PointVersion;
        public string ReleaseType;
    }

    public class Output_GetSplineResults : Output_Result
    {
        public double[] X;
        public double[] Y;
        public double[] Z;
    }

    public class Output_GetSubjectNames : Output_Result
    {
        /// <summary>
        /// Three separate arrays with no length check between them.
        /// </summary>
        public string[] Names;
        public string[] Models;
        public bool[] Active;
    }

    public class Output_GetSubjectParam : Output_Result
    {
        public float Value;
        public bool HasValue;
    }

    public class Output_GetSubjectParamDetails : Output_Result
    {
        /// <summary>
        /// DefaultValue is held apart from Value, and Required and HasValue are independent flags.
        /// </summary>
        public float Value;
        public float DefaultValue;
        public string Unit;
        public bool Required;
        public bool HasValue;
    }

    public class Output_GetSubjectParamNames : Output_Result
    {
        public string[] Names;
    }

    public class Output_GetTrajectory : Output_Result
    {
        /// <summary>
        /// Four separate arrays, one per coordinate plus the flag array, with no length check
        /// between them.
        /// </summary>
        public double[] X;
        public double[] Y;
        public double[] Z;
        public bool[] E;
    }

    public class Output_GetTrajectoryAtFrame : Output_Result
    {
        /// <summary>
        /// Scalar coordinates for a single frame, unlike the array form above.
        /// </summary>
        public double X;
        public double Y;
        public double Z;
        public bool E;
    }

    public class Output_GetTrialName : Output_Result
    {
        public string Name;
        public string Path;
    }

    public class Output_GetTrialRange : Output_Result
    {
        /// <summary>
        /// Nothing orders the two frames, and uint subtraction wraps around: in an unchecked
        /// context 5 - 10 gives 4294967291 instead of a negative number.
        /// </summary>
        public uint StartFrame;
        public uint EndFrame;
    }

    public class Output_GetTrialRegionOfInterest : Output_Result
    {
        /// <summary>
        /// Same fields as Output_GetTrialRange but a distinct type.
        /// </summary>
        public uint StartFrame;
        public uint EndFrame;
    }

    public class Output_HasTrajectory : Output_Result
    {
        public bool Exists;
    }

    public class Output_ProcessRequest : Output_Result
    {
        /// <summary>
        /// Each entry is a name/value pair held as strings, so numeric values must be parsed by the
        /// caller.
        /// </summary>
        public Type_Parameter[] OutputParameters;
    }
}
