// Stand-in for the capture application's session: one trial read from the C3D file named by NEXUS_SESSION_C3D; writes are saved to it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using C3DLibrary;

internal class Session
{
    public const string Setting = "NEXUS_SESSION_C3D";

    public class Device { public string Name, Type; public double Rate; public List<DeviceOutput> Outputs = new List<DeviceOutput>(); }

    public class DeviceOutput
    {
        public string Name, Type, Unit;
        public string[] ChannelNames;
        public Func<double[]> Read;
    }

    // Quantity of a model output by its unit; trajectories with any other unit are markers.
    static readonly string[,] Quantities = { { "deg", "Angle", "Angles" }, { "N", "Force", "Forces" }, { "N/kg", "ForceNormalized", "Forces" },
        { "Nmm", "Torque", "Moments" }, { "Nmm/kg", "TorqueNormalized", "Moments" }, { "W", "Power", "Powers" }, { "W/kg", "PowerNormalized", "Powers" } };

    readonly C3DFile file;
    // Model outputs created in this session whose unit does not tell them from markers (e.g. modeled markers in mm).
    readonly Dictionary<string, string> created = new Dictionary<string, string>();
    public uint StartFrame, EndFrame;
    public double FrameRate;
    public string Folder, Name, Subject;
    public List<Device> Devices = new List<Device>();

    public static bool IsThisMachine(string host)
    {
        IPAddress address;
        if (string.Equals(host, "localhost", StringComparison.OrdinalIgnoreCase) || string.Equals(host, Dns.GetHostName(), StringComparison.OrdinalIgnoreCase)) return true;
        if (!IPAddress.TryParse(host, out address)) return false;
        return IPAddress.IsLoopback(address) || NetworkInterface.GetAllNetworkInterfaces()
            .SelectMany(n => n.GetIPProperties().UnicastAddresses).Any(u => u.Address.Equals(address));
    }

    public static Session Open()
    {
        string path = Environment.GetEnvironmentVariable(Setting);
        return string.IsNullOrEmpty(path) ? null : new Session(new C3DFile(path));
    }

    Session(C3DFile c3d)
    {
        file = c3d;
        StartFrame = (uint)file.StartFrame;
        EndFrame = (uint)file.EndFrame;
        FrameRate = file.VideoRate;
        Folder = Path.GetDirectoryName(file.FilePath) + Path.DirectorySeparatorChar;
        Name = file.FileName;
        Subject = file.SubjectCount > 0 ? file.GetSubject(0).Name : null;

        // Each force plate is a device; the other analog channels make one more. Every channel is an output of its own.
        // Samples count from frame 1 (NaN before the trial), the sample numbers DataProviderLib uses for C3D files too.
        int ratio = Math.Max(1, file.AnalogToVideoRatio), samples = (int)EndFrame * ratio;
        var plates = Enumerable.Range(0, file.ForceplateCount).Select(i => file.GetForceplate(i).AnalogChannelIndices.Select(c => c - 1).ToList()).ToList();
        plates.Add(Enumerable.Range(0, file.AnalogChannelCount).Where(c => !plates.Any(p => p.Contains(c))).ToList());
        for (int d = 0; d < plates.Count; d++)
        {
            bool plate = d < plates.Count - 1;
            var device = new Device { Name = plate ? "Force Plate " + (d + 1) : "Analog", Type = plate ? "ForcePlate" : "Other", Rate = FrameRate * ratio };
            foreach (int c in plates[d].Where(c => c >= 0 && c < file.AnalogChannelCount))
            {
                var channel = file.GetAnalogChannel(c);
                // In this stub each analog channel is an output with a single channel of its own,
                // while the capture application groups a force plate's channels into
                // multi-component outputs such as force and moment.
                device.Outputs.Add(new DeviceOutput { Name = channel.Name, Type = device.Type, Unit = channel.Unit, ChannelNames = new[] { channel.Name },
                    Read = () => Enumerable.Range(0, samples).Select(n => channel.GetDataAt(n).ToDouble()).ToArray() });
            }
            if (device.Outputs.Count > 0) Devices.Add(device);
        }
    }

    IEnumerable<C3DTrajectory> Trajectories(string subject) =>
        Enumerable.Range(0, file.TrajectoryCount).Select(i => file.GetTrajectory(i)).Where(t => t.Subject.Name == subject);

    public int UnlabeledCount => Trajectories("").Count();

    public uint FrameOf(double time) => (uint)Math.Floor(Math.Round(time * FrameRate, 4)) + 1;

    public List<double> EventTimes(string subject, string context, string eventName) =>
        Enumerable.Range(0, file.EventCount).Select(i => file.GetEvent(i))
            .Where(e => e.Subject.Name == subject && e.Context.Name == context && e.Label == eventName).Select(e => (double)e.Time).ToList();

    public bool AddEvent(string subject, string context, string eventName, double time)
    {
        file.AddEvent(new C3DAddEvent((float)time, context, eventName) { Subject = subject });
        return file.Save();
    }

    string QuantityOf(C3DTrajectory t)
    {
        string quantity;
        if (created.TryGetValue(t.Name, out quantity)) return quantity;
        int k = Enumerable.Range(0, Quantities.GetLength(0)).FirstOrDefault(i => Quantities[i, 0] == t.Unit) ;
        return Quantities[k, 0] == t.Unit ? Quantities[k, 1] : null;
    }

    public string[] MarkerNames(string subject, bool modelOutputs) =>
        Trajectories(subject).Where(t => (QuantityOf(t) != null) == modelOutputs).Select(t => t.Name).ToArray();

    public double[][] ReadSeries(string subject, string name, out bool[] exists)
    {
        var t = Trajectories(subject).First(q => q.Name == name);
        var points = Enumerable.Range(file.StartFrame, file.EndFrame - file.StartFrame + 1).Select(f => t.GetPointAt(f)).ToArray();
        exists = points.Select(p => p.IsValid).ToArray();
        return new[] { points.Select(p => p.X).ToArray(), points.Select(p => p.Y).ToArray(), points.Select(p => p.Z).ToArray() };
    }

    /// <summary>Group and quantity of a model output, or null when the subject has none of that name.</summary>
    public string[] OutputDetails(string subject, string name)
    {
        var t = Trajectories(subject).FirstOrDefault(q => q.Name == name);
        string quantity = t == null ? null : QuantityOf(t);
        if (quantity == null) return null;
        int k = Enumerable.Range(0, Quantities.GetLength(0)).FirstOrDefault(i => Quantities[i, 1] == quantity);
        return new[] { Quantities[k, 1] == quantity ? Quantities[k, 2] : "Modeled Markers", quantity };
    }

    /// <summary>A new output starts with every frame invalid.</summary>
    public bool CreateOutput(string subject, string name, string group, string quantity)
    {
        if (Trajectories(subject).Any(t => t.Name == name)) return false;
        int k = Enumerable.Range(0, Quantities.GetLength(0)).FirstOrDefault(i => Quantities[i, 1] == quantity);
        string unit = Quantities[k, 1] == quantity ? Quantities[k, 0] : "mm";
        if (unit == "mm") created[name] = quantity;
        var none = new float[EndFrame - StartFrame + 1];
        file.SetTrajectory(Prefix(subject) + name, unit, file.StartFrame, none, none, none, none.Select(v => -1f).ToArray());
        return file.Save();
    }

    public bool WriteOutput(string subject, string name, double[][] data, bool[] exists)
    {
        var t = Trajectories(subject).First(q => q.Name == name);
        Func<int, float[]> axis = a => data[a].Select(v => (float)v).ToArray();
        float[] residuals = exists.Select(e => e ? 0f : -1f).ToArray();
        file.SetTrajectory(Prefix(subject) + name, t.Unit, file.StartFrame, axis(0), axis(1), axis(2), residuals);
        return file.Save();
    }

    string Prefix(string subject) => Enumerable.Range(0, file.SubjectCount).Select(i => file.GetSubject(i)).FirstOrDefault(s => s.Name == subject)?.Prefix ?? "";

    public string[] ParamNames(string subject) => file.GetParameterNames(subject);

    /// <summary>unit is null when the subject has no parameter of that name.</summary>
    public bool ReadParam(string subject, string name, out float value, out string unit)
    {
        var p = file.GetParameter(name, subject);
        value = p == null ? 0 : p.Value;
        unit = p == null ? null : p.Unit;
        return p != null;
    }

    public bool WriteParam(string subject, string name, string unit, float value)
    {
        file.SetParameter(new C3DParamTransferClass(name, subject, unit, value));
        return file.Save();
    }
}
