// Stand-in for the capture application's native client library: one client talks to one session (Session.cs).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using R = ValnebexSDKClientCPP.ResultCode.Enum;

public static unsafe class NativeMethods
{
    /// <summary>Strings handed out stay valid until the next call on the same client.</summary>
    private class Client
    {
        public Session Session;
        public List<IntPtr> Owned = new List<IntPtr>();
    }

    private static Client Get(IntPtr handle)
    {
        if (handle == IntPtr.Zero) return null;
        Client c = (Client)GCHandle.FromIntPtr(handle).Target;
        foreach (IntPtr block in c.Owned) Marshal.FreeHGlobal(block);
        c.Owned.Clear();
        return c;
    }

    private static Session Connected(IntPtr handle)
    {
        Client c = Get(handle);
        return c == null ? null : c.Session;
    }

    private static std.basic_string* Strings(IntPtr handle, IList<string> texts)
    {
        Client c = (Client)GCHandle.FromIntPtr(handle).Target;
        IntPtr block = Marshal.AllocHGlobal(sizeof(std.basic_string) * Math.Max(1, texts.Count));
        c.Owned.Add(block);
        std.basic_string* items = (std.basic_string*)block;
        for (int i = 0; i < texts.Count; i++) std.basic_string.Write(items + i, texts[i], c.Owned);
        return items;
    }

    public static IntPtr CreateClient() { return GCHandle.ToIntPtr(GCHandle.Alloc(new Client())); }

    public static void DestroyClient(IntPtr handle) { Disconnect(handle); }

    public static void DeleteClient(IntPtr handle) { GCHandle.FromIntPtr(handle).Free(); }

    /// <summary>Only this machine's own addresses answer, and only when a session file is set.</summary>
    public static bool Connect(IntPtr handle, string host)
    {
        Client c = Get(handle);
        if (c == null || !Session.IsThisMachine(host)) return false;
        try { c.Session = Session.Open(); }
        catch (Exception) { c.Session = null; }
        return c.Session != null;
    }

    public static void Disconnect(IntPtr handle)
    {
        Client c = Get(handle);
        if (c != null) c.Session = null;
    }

    public static bool IsConnected(IntPtr handle) { return Connected(handle) != null; }

    public static uint GetFrameCount(IntPtr handle)
    {
        Session s = Connected(handle);
        return s == null ? 0 : s.EndFrame - s.StartFrame + 1;
    }

    public static double GetFrameRate(IntPtr handle)
    {
        Session s = Connected(handle);
        return s == null ? 0 : s.FrameRate;
    }

    public static uint GetUnlabeledCount(IntPtr handle)
    {
        Session s = Connected(handle);
        return s == null ? 0 : (uint)s.UnlabeledCount;
    }

    /// <summary>The commands are the requests this library answers.</summary>
    public static R GetCommandList(IntPtr handle, out std.basic_string* names, out int count)
    {
        // This stub's command list is the names of its own static methods that return a result
        // code, not the commands the capture application reports.
        string[] list = Connected(handle) == null ? new string[0] : typeof(NativeMethods).GetMethods()
            .Where(m => m.IsStatic && m.ReturnType == typeof(R)).Select(m => m.Name).ToArray();
        names = Strings(handle, list);
        count = list.Length;
        return list.Length > 0 ? R.Success : R.NotConnected;
    }

    public static R GetTrialRange(IntPtr handle, out uint start, out uint end)
    {
        Session s = Connected(handle);
        start = s == null ? 0 : s.StartFrame;
        end = s == null ? 0 : s.EndFrame;
        return s == null ? R.NotConnected : R.Success;
    }

    /// <summary>
    /// In this stub the region of interest is always the whole trial range, while the capture
    /// application reports the region the user has set, which can be narrower than the trial.
    /// </summary>
    public static R GetTrialRegionOfInterest(IntPtr handle, out uint start, out uint end)
    {
        return GetTrialRange(handle, out start, out end);
    }

    public static R GetTrialName(IntPtr handle, out std.basic_string* path, out std.basic_string* name)
    {
        Session s = Connected(handle);
        std.basic_string* texts = Strings(handle, s == null ? new[] { "", "" } : new[] { s.Folder, s.Name });
        path = texts;
        name = texts + 1;
        return s == null ? R.NotConnected : R.Success;
    }

    public static R GetDeviceIDs(IntPtr handle, out uint[] ids)
    {
        Session s = Connected(handle);
        ids = s == null ? new uint[0] : Enumerable.Range(1, s.Devices.Count).Select(i => (uint)i).ToArray();
        return s == null ? R.NotConnected : R.Success;
    }

    private static R Find<T>(Session s, List<T> items, uint id, out T item) where T : class
    {
        item = s != null && id >= 1 && id <= items.Count ? items[(int)id - 1] : null;
        return s == null ? R.NotConnected : item == null ? R.ApplicationError : R.Success;
    }

    public static R GetDeviceDetails(IntPtr handle, uint deviceID, out std.basic_string* name, out std.basic_string* type, out double rate, out uint[] outputIDs)
    {
        Session s = Connected(handle);
        Session.Device d;
        R result = Find(s, s == null ? null : s.Devices, deviceID, out d);
        std.basic_string* texts = Strings(handle, d == null ? new[] { "", "" } : new[] { d.Name, d.Type });
        name = texts;
        type = texts + 1;
        rate = d == null ? 0 : d.Rate;
        outputIDs = Enumerable.Range(1, d == null ? 0 : d.Outputs.Count).Select(i => (uint)i).ToArray();
        return result;
    }

    public static R GetDeviceOutputDetails(IntPtr handle, uint deviceID, uint outputID, out std.basic_string* name, out std.basic_string* type,
        out std.basic_string* unit, out bool ready, out uint[] channelIDs, out std.basic_string* channelNames)
    {
        Session s = Connected(handle);
        Session.Device d;
        Session.DeviceOutput o = null;
        R result = Find(s, s == null ? null : s.Devices, deviceID, out d);
        if (d != null) result = Find(s, d.Outputs, outputID, out o);
        std.basic_string* texts = Strings(handle, o == null ? new[] { "", "", "" } : new[] { o.Name, o.Type, o.Unit });
        name = texts;
        type = texts + 1;
        unit = texts + 2;
        ready = o != null;
        channelIDs = Enumerable.Range(1, o == null ? 0 : o.ChannelNames.Length).Select(i => (uint)i).ToArray();
        channelNames = Strings(handle, o == null ? new string[0] : o.ChannelNames);
        return result;
    }

    public static R GetDeviceChannel(IntPtr handle, uint deviceID, uint outputID, uint channelID, out double[] data, out bool ready, out double rate)
    {
        Session s = Connected(handle);
        Session.Device d;
        Session.DeviceOutput o = null;
        R result = Find(s, s == null ? null : s.Devices, deviceID, out d);
        if (d != null) result = Find(s, d.Outputs, outputID, out o);
        bool known = o != null && channelID >= 1 && channelID <= o.ChannelNames.Length;
        data = known ? o.Read() : new double[0];
        ready = known;
        rate = known ? d.Rate : 0;
        return result == R.Success && !known ? R.ApplicationError : result;
    }

    /// <summary>
    /// In this stub there is at most one subject, always active and with an empty model name, while
    /// the capture application lists every subject in the trial with its model name and its active
    /// flag.
    /// </summary>
    public static R GetSubjectNames(IntPtr handle, out std.basic_string* names, out std.basic_string* models, out bool[] active, out int count)
    {
        Session s = Connected(handle);
        string[] subjects = s == null || s.Subject == null ? new string[0] : new[] { s.Subject };
        names = Strings(handle, subjects);
        models = Strings(handle, subjects.Select(n => "").ToArray());
        active = subjects.Select(n => true).ToArray();
        count = subjects.Length;
        return s == null ? R.NotConnected : R.Success;
    }

    public static R GetEvents(IntPtr handle, string subject, string context, string eventName, out uint[] frames, out double[] offsets)
    {
        Session s = Connected(handle);
        List<double> times = s == null ? new List<double>() : s.EventTimes(subject, context, eventName);
        uint[] found = times.Select(t => s.FrameOf(t)).ToArray();
        offsets = times.Select((t, i) => t - (found[i] - 1) / s.FrameRate).ToArray();
        frames = found;
        return s == null ? R.NotConnected : R.Success;
    }

    public static R CreateAnEvent(IntPtr handle, string subject, string context, string eventName, uint frame, double offset)
    {
        Session s = Connected(handle);
        if (s == null) return R.NotConnected;
        if (frame < s.StartFrame || frame > s.EndFrame) return R.InvalidFrameNumber;
        return s.AddEvent(subject, context, eventName, (frame - 1) / s.FrameRate + offset) ? R.Success : R.ApplicationError;
    }

    private static R Names(IntPtr handle, Func<Session, string[]> list, out std.basic_string* names, out int count)
    {
        Session s = Connected(handle);
        string[] found = s == null ? new string[0] : list(s);
        names = Strings(handle, found);
        count = found.Length;
        return s == null ? R.NotConnected : R.Success;
    }

    public static R GetMarkerNames(IntPtr handle, string subject, out std.basic_string* names, out int count)
    {
        return Names(handle, s => s.MarkerNames(subject, false), out names, out count);
    }

    public static R GetTrajectory(IntPtr handle, string subject, string marker, out double[] x, out double[] y, out double[] z, out bool[] exists)
    {
        double[][] data;
        R result = ReadSeries(handle, subject, marker, false, out data, out exists);
        x = data[0];
        y = data[1];
        z = data[2];
        return result;
    }

    private static R ReadSeries(IntPtr handle, string subject, string name, bool modelOutput, out double[][] data, out bool[] exists)
    {
        Session s = Connected(handle);
        bool found = s != null && s.MarkerNames(subject, modelOutput).Contains(name);
        exists = new bool[0];
        data = found ? s.ReadSeries(subject, name, out exists) : new[] { new double[0], new double[0], new double[0] };
        return s == null ? R.NotConnected : found ? R.Success : R.ApplicationError;
    }

    public static R GetModelOutputNames(IntPtr handle, string subject, out std.basic_string* names, out int count)
    {
        return Names(handle, s => s.MarkerNames(subject, true), out names, out count);
    }

    public static R GetModelOutputDetails(IntPtr handle, string subject, string name, out std.basic_string* group, out std.basic_string* components, out std.basic_string* quantities, out int count)
    {
        Session s = Connected(handle);
        string[] parts = s == null ? null : s.OutputDetails(subject, name);
        group = Strings(handle, new[] { parts == null ? "" : parts[0] });
        components = Strings(handle, parts == null ? new string[0] : new[] { "X", "Y", "Z" });
        quantities = Strings(handle, parts == null ? new string[0] : new[] { parts[1], parts[1], parts[1] });
        count = parts == null ? 0 : 3;
        return s == null ? R.NotConnected : parts == null ? R.ApplicationError : R.Success;
    }

    public static R GetModelOutput(IntPtr handle, string subject, string name, out double[][] data, out bool[] exists)
    {
        return ReadSeries(handle, subject, name, true, out data, out exists);
    }

    /// <summary>Only three-component outputs of one quantity can be kept in the session file.</summary>
    public static R CreateModelOutput(IntPtr handle, string subject, string name, string group, string[] components, string[] quantities)
    {
        Session s = Connected(handle);
        if (s == null) return R.NotConnected;
        if (components.Length != 3 || quantities.Distinct().Count() != 1) return R.ApplicationError;
        return s.CreateOutput(subject, name, group, quantities[0]) ? R.Success : R.ApplicationError;
    }

    public static R SetModelOutput(IntPtr handle, string subject, string name, double[][] data, bool[] exists)
    {
        Session s = Connected(handle);
        if (s == null) return R.NotConnected;
        if (s.OutputDetails(subject, name) == null || data.Length != 3) return R.ApplicationError;
        return s.WriteOutput(subject, name, data, exists) ? R.Success : R.ApplicationError;
    }

    public static R GetAnalysisParamNames(IntPtr handle, string subject, out std.basic_string* names, out int count)
    {
        return Names(handle, s => s.ParamNames(subject), out names, out count);
    }

    public static R GetAnalysisParamDetails(IntPtr handle, string subject, string name, out float value, out std.basic_string* unit, out bool hasValue)
    {
        Session s = Connected(handle);
        string found = null;
        value = 0;
        hasValue = s != null && s.ReadParam(subject, name, out value, out found);
        unit = Strings(handle, new[] { found ?? "" });
        return s == null ? R.NotConnected : found == null ? R.ApplicationError : R.Success;
    }

    public static R GetAnalysisParam(IntPtr handle, string subject, string name, out float value, out bool hasValue)
    {
        std.basic_string* unit;
        return GetAnalysisParamDetails(handle, subject, name, out value, out unit, out hasValue);
    }

    public static R CreateAnalysisParam(IntPtr handle, string subject, string name, float value, string unit)
    {
        Session s = Connected(handle);
        if (s == null) return R.NotConnected;
        if (s.ParamNames(subject).Contains(name)) return R.ApplicationError;
        return s.WriteParam(subject, name, unit, value) ? R.Success : R.ApplicationError;
    }

    public static R SetAnalysisParam(IntPtr handle, string subject, string name, float value)
    {
        Session s = Connected(handle);
        float old;
        string unit;
        if (s == null) return R.NotConnected;
        s.ReadParam(subject, name, out old, out unit);
        return unit != null && s.WriteParam(subject, name, unit, value) ? R.Success : R.ApplicationError;
    }
}
