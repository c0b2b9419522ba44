// Stand-in for the C3D file library: the trial contents a C3DFile hands out (trajectories, subjects, analog channels, events, force plates, parameters).
using System;

namespace C3DLibrary
{
    public class C3DTrajectory
    {
        readonly C3DFile file;
        internal C3DTrajectory(C3DFile file, int index, C3DSubject subject, string name, string kind)
        {
            this.file = file; Index = index; Subject = subject; Name = name; Kind = kind;
        }
        internal int Index { get; }
        internal string Kind { get; }
        internal string OriginalLabel { get; set; }
        internal string Label => Subject.Prefix + Name;
        public string Name { get; set; }
        public C3DSubject Subject { get; }
        public string Unit => file.UnitOf(Kind);
        public C3DType GetPointAt(int frame) => file.Point(Index, frame);
        public int FirstValidFrame => Valid(file.StartFrame, 1);
        public int LastValidFrame => Valid(file.EndFrame, -1);

        int Valid(int from, int step)
        {
            for (int f = from; f >= file.StartFrame && f <= file.EndFrame; f += step) if (GetPointAt(f).IsValid) return f;
            return -1;
        }

        public void ExpandBoundingBox(C3DBoundingBox box)
        {
            for (int f = file.StartFrame; f <= file.EndFrame; f++)
            {
                var p = GetPointAt(f);
                if (!p.IsValid) continue;
                bool first = !box.MinPoint.IsValid;
                box.MinPoint = new C3DPoint(first ? p.X : Math.Min(p.X, box.MinPoint.X), first ? p.Y : Math.Min(p.Y, box.MinPoint.Y), first ? p.Z : Math.Min(p.Z, box.MinPoint.Z), true);
                box.MaxPoint = new C3DPoint(first ? p.X : Math.Max(p.X, box.MaxPoint.X), first ? p.Y : Math.Max(p.Y, box.MaxPoint.Y), first ? p.Z : Math.Max(p.Z, box.MaxPoint.Z), true);
            }
        }
    }

    /// <summary>One trajectory sample; IsValid is False in a gap.</summary>
    public struct C3DType
    {
        internal C3DType(double x, double y, double z, bool valid) { X = x; Y = y; Z = z; IsValid = valid; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public bool IsValid { get; }
    }

    public struct C3DPoint
    {
        internal C3DPoint(double x, double y, double z, bool valid) { X = x; Y = y; Z = z; IsValid = valid; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public bool IsValid { get; }
    }

    /// <summary>Both corners start invalid until a valid point is added.</summary>
    public class C3DBoundingBox
    {
        public C3DPoint MinPoint { get; internal set; }
        public C3DPoint MaxPoint { get; internal set; }
    }

    public class C3DSubject
    {
        internal C3DSubject(string name, string prefix) { Name = name; Prefix = prefix; }
        public string Name { get; }
        public string Prefix { get; }
    }

    public class C3DAnalogChannel
    {
        readonly float[] raw;
        readonly int firstSample;
        readonly float factor, offset;
        internal C3DAnalogChannel(string name, string unit, float[] raw, int firstSample, float factor, float offset)
        {
            Name = name; Unit = unit; this.raw = raw; this.firstSample = firstSample; this.factor = factor; this.offset = offset;
        }
        public string Name { get; }
        public string Unit { get; }

        /// <summary>Sample n counts from frame 1: frame f starts at sample (f - 1) * AnalogToVideoRatio.</summary>
        public C3DAnalogValue GetDataAt(int n)
        {
            int i = n - firstSample;
            return i >= 0 && i < raw.Length ? new C3DAnalogValue((raw[i] - offset) * (double)factor) : new C3DAnalogValue(double.NaN);
        }
    }

    /// <summary>A scaled analog sample; outside the trial it is NaN and not valid.</summary>
    public struct C3DAnalogValue
    {
        readonly double value;
        internal C3DAnalogValue(double value) { this.value = value; }
        public bool IsValid => !double.IsNaN(value);
        public double ToDouble() => value;
    }

    public class C3DEventContext
    {
        internal C3DEventContext(string name) { Name = name; }
        public string Name { get; }
    }

    public class C3DEvent
    {
        internal C3DEvent(string label, float time, string context, C3DSubject subject)
        {
            Label = label; Time = time; Context = new C3DEventContext(context); Subject = subject;
        }
        public string Label { get; }
        /// <summary>Seconds, with frame 1 at 0.</summary>
        public float Time { get; }
        public C3DEventContext Context { get; }
        public C3DSubject Subject { get; }
    }

    public class C3DAddEvent
    {
        public C3DAddEvent(float time, string context, string label) { Time = time; Context = context; Label = label; }
        public float Time { get; }
        public string Context { get; }
        public string Label { get; }
        /// <summary>Name of the subject the event belongs to; none when empty.</summary>
        public string Subject { get; set; } = "";
    }

    public class C3DForcePlate
    {
        internal C3DForcePlate(int type, float[,] corners, float[] origin, short[] channels)
        {
            PlateType = type; Corners = corners; Origin = origin; AnalogChannelIndices = channels;
        }
        public int PlateType { get; }
        /// <summary>[corner, axis]</summary>
        public float[,] Corners { get; }
        public float[] Origin { get; }
        /// <summary>One-based analog channel numbers.</summary>
        public short[] AnalogChannelIndices { get; }
    }

    public class C3DParamTransferClass
    {
        public C3DParamTransferClass(string name, string subject, string unit, float value) { Name = name; Subject = subject; Unit = unit; Value = value; }
        public string Name { get; }
        public string Subject { get; }
        public string Unit { get; }
        public float Value { get; }
    }
}
