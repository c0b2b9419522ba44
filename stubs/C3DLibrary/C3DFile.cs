// Stand-in for the C3D file library: reads and writes C3D files after the public C3D format, with only the members DataProviderLib calls.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace C3DLibrary
{
    public class C3DFile
    {
        class Param { public string Name, Desc = ""; public bool Locked; public sbyte Type; public byte[] Dims = new byte[0], Data = new byte[0]; }
        class Group { public int Id; public string Name = "", Desc = ""; public bool Locked; public List<Param> Params = new List<Param>(); }

        // Model outputs that are not markers are listed in POINT:<kind>S, their unit in POINT:<kind>_UNITS.
        static readonly string[,] Kinds = { { "ANGLE", "deg" }, { "FORCE", "N" }, { "MOMENT", "Nmm" }, { "POWER", "W" }, { "SCALAR", "" } };
        static readonly Encoding Latin1 = Encoding.GetEncoding("iso-8859-1");
        readonly List<Group> groups = new List<Group>();
        readonly byte[] header = new byte[512];
        readonly byte[] paramLead;
        readonly int ratio, channels;
        readonly float scale;
        readonly List<float[]> points = new List<float[]>();   // per trajectory: X, Y, Z and the camera/residual word, frame after frame
        readonly float[][] analog;                             // per channel: raw samples
        readonly List<C3DTrajectory> trajectories = new List<C3DTrajectory>();
        readonly List<C3DSubject> subjects;
        readonly List<C3DAnalogChannel> analogChannels;
        readonly List<C3DEvent> events;
        readonly C3DSubject noSubject = new C3DSubject("", "");
        bool eventsChanged;

        public int StartFrame { get; }
        public int EndFrame { get; }
        public double VideoRate { get; }
        public int AnalogToVideoRatio => ratio;
        public string FilePath { get; }
        public string FileName => Path.GetFileNameWithoutExtension(FilePath);
        int Frames => EndFrame - StartFrame + 1;

        public C3DFile(string path)
        {
            FilePath = Path.GetFullPath(path);
            var b = File.ReadAllBytes(FilePath);
            if (b.Length < 1024 || b[1] != 0x50) throw new InvalidDataException("Not a C3D file: " + path);
            int ps = (b[0] - 1) * 512, proc = b[ps + 3] - 83; // 1 Intel, 2 DEC, 3 MIPS
            if (proc < 1 || proc > 3) throw new InvalidDataException("Unknown processor type in " + path);
            Func<int, short> i16 = o => proc == 3 ? (short)(b[o] << 8 | b[o + 1]) : BitConverter.ToInt16(b, o);
            Func<int, float> f32 = o => proc == 1 ? BitConverter.ToSingle(b, o)
                : proc == 3 ? BitConverter.ToSingle(new[] { b[o + 3], b[o + 2], b[o + 1], b[o] }, 0)
                : BitConverter.ToSingle(new[] { b[o + 2], b[o + 3], b[o], b[o + 1] }, 0) / 4;

            // The header is kept in Intel order, so Save can write it back as it is.
            Array.Copy(b, header, 512);
            foreach (int w in new[] { 2, 3, 4, 5, 6, 9, 10, 148, 149, 150, 151, 152 }) Put16(header, w, i16(2 * w - 2));
            foreach (int w in new[] { 7, 11 }.Concat(Enumerable.Range(0, 18).Select(k => 153 + 2 * k))) PutF(header, w, f32(2 * w - 2));

            var byId = new Dictionary<int, Group>();
            Func<int, Group> grp = id => { if (!byId.TryGetValue(id, out var g)) { byId[id] = g = new Group { Id = id }; groups.Add(g); } return g; };
            paramLead = new[] { b[ps], b[ps + 1] };
            for (int pos = ps + 4, end = Math.Min(b.Length, ps + b[ps + 2] * 512); pos + 2 <= end;)
            {
                int nl = Math.Abs((sbyte)b[pos]), id = (sbyte)b[pos + 1];
                if (nl == 0 || id == 0) break;
                string name = Latin1.GetString(b, pos + 2, nl);
                int op = pos + 2 + nl, next = (ushort)i16(op), q = op + 2;
                if (id < 0)
                {
                    var g = grp(-id);
                    g.Name = name; g.Locked = (sbyte)b[pos] < 0; g.Desc = Latin1.GetString(b, q + 1, b[q]);
                }
                else
                {
                    var p = new Param { Name = name, Locked = (sbyte)b[pos] < 0, Type = (sbyte)b[q], Dims = b.Skip(q + 2).Take(b[q + 1]).ToArray() };
                    int size = Math.Abs((int)p.Type), n = p.Dims.Aggregate(1, (s, d) => s * d);
                    q += 2 + p.Dims.Length;
                    p.Data = new byte[n * size];
                    for (int k = 0; k < n; k++)
                        if (size == 2) Array.Copy(BitConverter.GetBytes(i16(q + 2 * k)), 0, p.Data, 2 * k, 2);
                        else if (size == 4) Array.Copy(BitConverter.GetBytes(f32(q + 4 * k)), 0, p.Data, 4 * k, 4);
                        else p.Data[k] = b[q + k];
                    q += p.Data.Length;
                    p.Desc = Latin1.GetString(b, q + 1, b[q]);
                    grp(id).Params.Add(p);
                }
                if (next == 0) break;
                pos = op + next;
            }

            StartFrame = W(4); EndFrame = W(5); scale = F(7); ratio = W(10); VideoRate = F(11);
            channels = ratio > 0 ? W(3) / ratio : 0;
            bool isFloat = scale < 0, unsigned = Strings("ANALOG", "FORMAT").FirstOrDefault() == "UNSIGNED";
            int es = isFloat ? 4 : 2, o = (W(9) - 1) * 512;
            Func<int, float> val = k => isFloat ? f32(k) : i16(k);
            for (int t = 0; t < W(2); t++) points.Add(new float[Frames * 4]);
            analog = Enumerable.Range(0, channels).Select(c => new float[Frames * ratio]).ToArray();
            for (int f = 0; f < Frames; f++)
            {
                foreach (var p in points)
                    for (int k = 0; k < 4; k++, o += es) p[4 * f + k] = val(o) * (isFloat || k == 3 ? 1 : scale);
                for (int s = 0; s < ratio; s++)
                    for (int c = 0; c < channels; c++, o += es) analog[c][f * ratio + s] = unsigned && !isFloat ? (ushort)i16(o) : val(o);
            }

            var names = Strings("SUBJECTS", "NAMES");
            var prefixes = Strings("SUBJECTS", "LABEL_PREFIXES");
            subjects = names.Select((n, i) => new C3DSubject(n, prefixes.ElementAtOrDefault(i) ?? "")).ToList();
            var labels = Strings("POINT", "LABELS");
            for (int t = 0; t < points.Count; t++)
            {
                string label = labels.ElementAtOrDefault(t) ?? "", kind = null;
                for (int k = 0; k < Kinds.GetLength(0); k++) if (Strings("POINT", Kinds[k, 0] + "S").Contains(label)) kind = Kinds[k, 0];
                trajectories.Add(Attach(label, t, kind, label));
            }

            var ls = Strings("ANALOG", "LABELS");
            var us = Strings("ANALOG", "UNITS");
            var sc = Floats("ANALOG", "SCALE");
            var of = Floats("ANALOG", "OFFSET");
            float gen = Floats("ANALOG", "GEN_SCALE").DefaultIfEmpty(1).First();
            analogChannels = Enumerable.Range(0, channels).Select(c => new C3DAnalogChannel(ls.ElementAtOrDefault(c) ?? "", us.ElementAtOrDefault(c) ?? "",
                analog[c], (StartFrame - 1) * ratio, (c < sc.Length ? sc[c] : 1) * gen, c >= of.Length ? 0 : unsigned && of[c] < 0 ? of[c] + 65536 : of[c])).ToList();

            var ctx = Strings("EVENT", "CONTEXTS");
            var lab = Strings("EVENT", "LABELS");
            var sub = Strings("EVENT", "SUBJECTS");
            var tim = Floats("EVENT", "TIMES");
            int ne = Find("EVENT", "USED") != null ? (int)Floats("EVENT", "USED")[0] : lab.Length;
            events = Enumerable.Range(0, ne).Select(i => new C3DEvent(lab.ElementAtOrDefault(i) ?? "", 2 * i + 1 < tim.Length ? tim[2 * i] * 60 + tim[2 * i + 1] : 0,
                ctx.ElementAtOrDefault(i) ?? "", SubjectNamed(sub.ElementAtOrDefault(i) ?? ""))).ToList();
        }

        public int TrajectoryCount => trajectories.Count;
        public C3DTrajectory GetTrajectory(int index) => trajectories[index];
        public int SubjectCount => subjects.Count;
        public C3DSubject GetSubject(int index) => subjects[index];
        public int AnalogChannelCount => channels;
        public C3DAnalogChannel GetAnalogChannel(int index) => analogChannels[index];
        public int EventCount => events.Count;
        public C3DEvent GetEvent(int index) => events[index];
        public int ForceplateCount => Find("FORCE_PLATFORM", "USED") != null ? (int)Floats("FORCE_PLATFORM", "USED")[0] : 0;

        public C3DForcePlate GetForceplate(int index)
        {
            if (index < 0 || index >= ForceplateCount) throw new ArgumentOutOfRangeException(nameof(index));
            var ch = Find("FORCE_PLATFORM", "CHANNEL");
            int n = ch != null && ch.Dims.Length > 1 ? ch.Dims[0] : 6;
            var c = Floats("FORCE_PLATFORM", "CORNERS").Skip(12 * index).ToArray();
            var corners = new float[4, 3];
            for (int i = 0; i < 12; i++) corners[i / 3, i % 3] = c[i];
            return new C3DForcePlate((int)Floats("FORCE_PLATFORM", "TYPE")[index], corners, Floats("FORCE_PLATFORM", "ORIGIN").Skip(3 * index).Take(3).ToArray(),
                Floats("FORCE_PLATFORM", "CHANNEL").Skip(n * index).Take(n).Select(v => (short)v).ToArray());
        }

        public C3DParamTransferClass GetParameter(string name, string subject)
        {
            int i = AnalysisIndex(name, subject);
            return i < 0 ? null : new C3DParamTransferClass(name, subject, Strings("ANALYSIS", "UNITS").ElementAtOrDefault(i) ?? "", Floats("ANALYSIS", "VALUES").ElementAtOrDefault(i));
        }

        public string[] GetParameterNames(string subject)
        {
            var s = Strings("ANALYSIS", "SUBJECTS");
            return Strings("ANALYSIS", "NAMES").Where((n, i) => s.ElementAtOrDefault(i) == subject).ToArray();
        }

        public void SetParameter(C3DParamTransferClass par)
        {
            var names = Strings("ANALYSIS", "NAMES").ToList();
            var subs = Fit(Strings("ANALYSIS", "SUBJECTS").ToList(), names.Count, "");
            int i = AnalysisIndex(par.Name, par.Subject);
            if (i < 0) { i = names.Count; names.Add(par.Name); subs.Add(par.Subject); }
            var units = Fit(Strings("ANALYSIS", "UNITS").ToList(), names.Count, "");
            var values = Fit(Floats("ANALYSIS", "VALUES").ToList(), names.Count, 0f);
            units[i] = par.Unit;
            values[i] = par.Value;
            PutStrings("ANALYSIS", "NAMES", names);
            PutStrings("ANALYSIS", "SUBJECTS", subs);
            PutStrings("ANALYSIS", "UNITS", units);
            PutNums("ANALYSIS", "VALUES", 4, 1, values);
            foreach (var d in new[] { "CONTEXTS", "DESCRIPTIONS" })
                if (Find("ANALYSIS", d) != null) PutStrings("ANALYSIS", d, Fit(Strings("ANALYSIS", d).ToList(), names.Count, ""));
            PutScalar("ANALYSIS", "USED", 2, names.Count);
        }

        public void AddEvent(C3DAddEvent e)
        {
            events.Add(new C3DEvent(e.Label, e.Time, e.Context, SubjectNamed(e.Subject)));
            eventsChanged = true;
        }

        /// <summary>X, Y, Z and R hold frames from startFrame on; a negative R marks a gap. A new label becomes a new trajectory.</summary>
        public void SetTrajectory(string label, string unit, int startFrame, float[] x, float[] y, float[] z, float[] r)
        {
            var t = trajectories.FirstOrDefault(q => q.Label == label);
            if (t == null)
            {
                trajectories.Add(t = Attach(label, points.Count, unit == UnitOf(null) ? null : KindOf(unit), null));
                points.Add(new float[Frames * 4]);
            }
            var p = points[t.Index];
            float sc = scale != 0 ? Math.Abs(scale) : 1;
            for (int f = 0; f < Frames; f++)
            {
                int i = StartFrame + f - startFrame;
                bool ok = i >= 0 && i < x.Length && r[i] >= 0;
                p[4 * f] = ok ? x[i] : 0;
                p[4 * f + 1] = ok ? y[i] : 0;
                p[4 * f + 2] = ok ? z[i] : 0;
                p[4 * f + 3] = ok ? Math.Min(255, (float)Math.Round(r[i] / sc)) : -1;
            }
        }

        /// <summary>Rewrites the whole file (Intel byte order, float data), keeping every group it did not change.</summary>
        public bool Save()
        {
            try
            {
                File.WriteAllBytes(FilePath, Build());
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        byte[] Build()
        {
            if (trajectories.Any(t => t.OriginalLabel != t.Label))
            {
                for (int k = 0; k < Kinds.GetLength(0); k++)
                {
                    var list = Strings("POINT", Kinds[k, 0] + "S").ToList();
                    var changed = trajectories.Where(t => t.Kind == Kinds[k, 0] && t.OriginalLabel != t.Label).ToList();
                    foreach (var t in changed)
                    {
                        int j = list.IndexOf(t.OriginalLabel);
                        if (j < 0) list.Add(t.Label); else list[j] = t.Label;
                    }
                    if (changed.Count > 0) PutStrings("POINT", Kinds[k, 0] + "S", list);
                }
                PutStrings("POINT", "LABELS", trajectories.Select(t => t.Label).ToList());
                if (Find("POINT", "DESCRIPTIONS") != null) PutStrings("POINT", "DESCRIPTIONS", Fit(Strings("POINT", "DESCRIPTIONS").ToList(), trajectories.Count, ""));
                foreach (var t in trajectories) t.OriginalLabel = t.Label;
            }
            if (eventsChanged)
            {
                PutScalar("EVENT", "USED", 2, events.Count);
                PutStrings("EVENT", "CONTEXTS", events.Select(e => e.Context.Name).ToList());
                PutStrings("EVENT", "LABELS", events.Select(e => e.Label).ToList());
                PutStrings("EVENT", "SUBJECTS", events.Select(e => e.Subject.Name).ToList());
                PutNums("EVENT", "TIMES", 4, 2, events.SelectMany(e => new[] { 0f, e.Time }).ToList());
                if (Find("EVENT", "DESCRIPTIONS") != null) PutStrings("EVENT", "DESCRIPTIONS", Fit(Strings("EVENT", "DESCRIPTIONS").ToList(), events.Count, ""));
                foreach (var n in new[] { "ICON_IDS", "GENERIC_FLAGS" })
                    if (Find("EVENT", n) != null) PutNums("EVENT", n, Find("EVENT", n).Type, 1, Fit(Floats("EVENT", n).ToList(), events.Count, 0f));
                eventsChanged = false;
            }
            float s = scale < 0 ? scale : scale == 0 ? -1 : -scale;
            PutScalar("POINT", "USED", 2, trajectories.Count);
            PutScalar("POINT", "SCALE", 4, s);
            PutScalar("POINT", "DATA_START", 2, 0);
            int dataStart = 2 + ParamSection().Length / 512;
            PutScalar("POINT", "DATA_START", 2, dataStart);

            var h = (byte[])header.Clone();
            h[0] = 2;
            h[1] = 0x50;
            Put16(h, 2, trajectories.Count);
            Put16(h, 3, channels * ratio);
            PutF(h, 7, s);
            Put16(h, 9, dataStart);
            var ms = new MemoryStream();
            var w = new BinaryWriter(ms);
            w.Write(h);
            w.Write(ParamSection());
            for (int f = 0; f < Frames; f++)
            {
                foreach (var p in points) for (int k = 0; k < 4; k++) w.Write(p[4 * f + k]);
                for (int i = 0; i < ratio; i++) foreach (var c in analog) w.Write(c[f * ratio + i]);
            }
            w.Write(new byte[(512 - ms.Length % 512) % 512]);
            return ms.ToArray();
        }

        byte[] ParamSection()
        {
            var ms = new MemoryStream();
            var w = new BinaryWriter(ms);
            w.Write(paramLead);
            w.Write(new byte[] { 0, 84 });
            long last = -1;
            Action<string, bool, int, byte[]> entry = (name, locked, id, rest) =>
            {
                var n = Latin1.GetBytes(name);
                w.Write((sbyte)(locked ? -n.Length : n.Length));
                w.Write((sbyte)id);
                w.Write(n);
                last = ms.Position;
                w.Write((short)(rest.Length + 2));
                w.Write(rest);
            };
            Func<string, byte[]> desc = d => new[] { (byte)d.Length }.Concat(Latin1.GetBytes(d)).ToArray();
            foreach (var g in groups)
            {
                entry(g.Name, g.Locked, -g.Id, desc(g.Desc));
                foreach (var p in g.Params)
                    entry(p.Name, p.Locked, g.Id, new[] { (byte)p.Type, (byte)p.Dims.Length }.Concat(p.Dims).Concat(p.Data).Concat(desc(p.Desc)).ToArray());
            }
            var r = ms.ToArray();
            if (last >= 0) r[last] = r[last + 1] = 0;
            Array.Resize(ref r, (r.Length + 511) / 512 * 512);
            r[2] = (byte)(r.Length / 512);
            return r;
        }

        internal C3DType Point(int index, int frame)
        {
            int f = frame - StartFrame;
            var p = points[index];
            return f < 0 || f >= Frames ? new C3DType() : new C3DType(p[4 * f], p[4 * f + 1], p[4 * f + 2], p[4 * f + 3] >= 0);
        }

        internal string UnitOf(string kind)
        {
            if (kind == null) return Strings("POINT", "UNITS").FirstOrDefault() ?? "mm";
            return Strings("POINT", kind + "_UNITS").FirstOrDefault() ?? Enumerable.Range(0, Kinds.GetLength(0)).Where(k => Kinds[k, 0] == kind).Select(k => Kinds[k, 1]).First();
        }

        string KindOf(string unit)
        {
            var all = Enumerable.Range(0, Kinds.GetLength(0));
            string kind = all.Where(k => Strings("POINT", Kinds[k, 0] + "_UNITS").FirstOrDefault() == unit).Select(k => Kinds[k, 0]).FirstOrDefault()
                ?? all.Where(k => Kinds[k, 1] == unit).Select(k => Kinds[k, 0]).FirstOrDefault() ?? "SCALAR";
            if (Find("POINT", kind + "_UNITS") == null) PutStrings("POINT", kind + "_UNITS", new List<string> { unit });
            return kind;
        }

        C3DTrajectory Attach(string label, int index, string kind, string originalLabel)
        {
            var s = subjects.Where(q => label.StartsWith(q.Prefix, StringComparison.Ordinal)).OrderByDescending(q => q.Prefix.Length).FirstOrDefault() ?? noSubject;
            return new C3DTrajectory(this, index, s, label.Substring(s.Prefix.Length), kind) { OriginalLabel = originalLabel };
        }

        C3DSubject SubjectNamed(string name) => subjects.FirstOrDefault(s => s.Name == name) ?? (name == "" ? noSubject : new C3DSubject(name, ""));

        int AnalysisIndex(string name, string subject)
        {
            var n = Strings("ANALYSIS", "NAMES");
            var s = Strings("ANALYSIS", "SUBJECTS");
            for (int i = 0; i < n.Length; i++) if (n[i] == name && s.ElementAtOrDefault(i) == subject) return i;
            return -1;
        }

        static List<T> Fit<T>(List<T> list, int count, T pad)
        {
            while (list.Count < count) list.Add(pad);
            return list;
        }

        int W(int word) => BitConverter.ToUInt16(header, 2 * word - 2);
        float F(int word) => BitConverter.ToSingle(header, 2 * word - 2);
        static void Put16(byte[] h, int word, int v) => Array.Copy(BitConverter.GetBytes((short)v), 0, h, 2 * word - 2, 2);
        static void PutF(byte[] h, int word, float v) => Array.Copy(BitConverter.GetBytes(v), 0, h, 2 * word - 2, 4);

        Param Find(string g, string n) =>
            groups.FirstOrDefault(q => string.Equals(q.Name, g, StringComparison.OrdinalIgnoreCase))?.Params.FirstOrDefault(p => string.Equals(p.Name, n, StringComparison.OrdinalIgnoreCase));

        // Lists longer than 255 go on in NAME2, NAME3, ...
        IEnumerable<Param> Chain(string g, string n)
        {
            for (int k = 1; Find(g, k == 1 ? n : n + k) != null; k++) yield return Find(g, k == 1 ? n : n + k);
        }

        string[] Strings(string g, string n) => Chain(g, n).Where(p => p.Type == -1).SelectMany(p =>
        {
            int len = p.Dims.Length > 0 ? p.Dims[0] : 1;
            return Enumerable.Range(0, len == 0 ? 0 : p.Data.Length / len).Select(i => Latin1.GetString(p.Data, i * len, len).TrimEnd(' ', '\0'));
        }).ToArray();

        float[] Floats(string g, string n) => Chain(g, n).SelectMany(p => Enumerable.Range(0, p.Data.Length / Math.Abs((int)p.Type)).Select(i =>
            p.Type == 4 ? BitConverter.ToSingle(p.Data, 4 * i) : p.Type == 2 ? BitConverter.ToInt16(p.Data, 2 * i) : p.Type == 1 ? p.Data[i] : 0f)).ToArray();

        Param Create(string g, string n)
        {
            var group = groups.FirstOrDefault(q => string.Equals(q.Name, g, StringComparison.OrdinalIgnoreCase));
            if (group == null) groups.Add(group = new Group { Name = g, Id = groups.Select(q => q.Id).DefaultIfEmpty(0).Max() + 1 });
            var p = Find(g, n);
            if (p == null) group.Params.Add(p = new Param { Name = n });
            return p;
        }

        void Put(string g, string n, sbyte type, byte[] inner, int count, byte[] data)
        {
            int per = Math.Abs((int)type) * inner.Aggregate(1, (s, d) => s * d), k = 0;
            for (int c = 0; k == 0 || c < count; k++, c += 255)
            {
                var p = Create(g, k == 0 ? n : n + (k + 1));
                p.Type = type;
                p.Dims = inner.Concat(new[] { (byte)Math.Min(255, count - c) }).ToArray();
                p.Data = data.Skip(c * per).Take(p.Dims.Last() * per).ToArray();
            }
            for (var group = groups.First(q => string.Equals(q.Name, g, StringComparison.OrdinalIgnoreCase)); group.Params.RemoveAll(p => string.Equals(p.Name, n + (k + 1), StringComparison.OrdinalIgnoreCase)) > 0; k++) { }
        }

        void PutStrings(string g, string n, List<string> values)
        {
            int len = Math.Max(1, values.Select(v => v.Length).DefaultIfEmpty(0).Max());
            Put(g, n, -1, new[] { (byte)len }, values.Count, values.SelectMany(v => Latin1.GetBytes(v.PadRight(len))).ToArray());
        }

        void PutNums(string g, string n, sbyte type, int inner, List<float> values) =>
            Put(g, n, type, inner == 1 ? new byte[0] : new[] { (byte)inner }, values.Count / inner, values.SelectMany(v => Bytes(type, v)).ToArray());

        void PutScalar(string g, string n, sbyte type, float v)
        {
            var p = Create(g, n);
            p.Type = type;
            p.Dims = new byte[0];
            p.Data = Bytes(type, v);
        }

        static byte[] Bytes(sbyte type, float v) => type == 4 ? BitConverter.GetBytes(v) : type == 2 ? BitConverter.GetBytes((short)v) : new[] { (byte)v };
    }
}
