// Stand-in for Excel (no Excel here): workbooks of cell values, each kept in its file as tab-separated text per sheet.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace Microsoft.Office.Interop.Excel
{
    public class Application
    {
        bool visible;
        public Workbooks Workbooks { get; } = new Workbooks();
        public bool UserControl { get; set; }

        /// <summary>There is no window: making the application visible saves each never-saved workbook to the
        /// temporary folder (BookN.txt), where the user can open it.</summary>
        public bool Visible
        {
            get => visible;
            set { visible = value; if (value) foreach (Workbook w in Workbooks.List.Where(w => w.FullName == null)) w.Save(); }
        }

        /// <summary>Closes every workbook without saving.</summary>
        public void Quit() { foreach (Workbook w in Workbooks.List.ToList()) w.Close(false); }
    }

    public class Workbooks
    {
        internal readonly List<Workbook> List = new List<Workbook>();
        static int created;

        public Workbook this[object index] => List[Convert.ToInt32(index) - 1];

        public Workbook Add()
        {
            var w = new Workbook(this, "Book" + ++created);
            w.Sheets.List.Add(new Worksheet());
            List.Add(w);
            return w;
        }

        /// <summary>Reads a workbook that this stand-in saved; anything else is refused.</summary>
        public Workbook Open(string filename)
        {
            string full = System.IO.Path.GetFullPath(filename);
            string[] lines = File.ReadAllLines(full, Encoding.UTF8);
            if (lines.Length == 0 || !lines[0].StartsWith(Workbook.Marker))
                throw new IOException("'" + filename + "' is not a workbook that this Excel stand-in can read.");
            var w = new Workbook(this, System.IO.Path.GetFileName(full)) { FullName = full };
            Worksheet sheet = null;
            int row = 0;
            foreach (string line in lines.Skip(1))
            {
                if (line == Workbook.SheetLine) { w.Sheets.List.Add(sheet = new Worksheet()); row = 0; continue; }
                row++;
                string[] cells = line.Split('\t');
                for (int c = 0; c < cells.Length; c++)
                    if (cells[c].Length > 0) sheet.Values[(row, c + 1)] = Parse(Unescape(cells[c]));
            }
            List.Add(w);
            return w;
        }

        static object Parse(string s) => double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out double d) ? d : (object)s;

        static string Unescape(string s)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                if (s[i] != '\\' || i + 1 == s.Length) { sb.Append(s[i]); continue; }
                char n = s[++i];
                sb.Append(n == 't' ? '\t' : n == 'n' ? '\n' : n == 'r' ? '\r' : n);
            }
            return sb.ToString();
        }
    }

    public class Workbook
    {
        internal const string Marker = "\\workbook";
        internal const string SheetLine = "\\sheet";
        readonly Workbooks owner;
        readonly string name;
        internal string FullName;
        internal readonly Sheets Sheets = new Sheets();

        internal Workbook(Workbooks owner, string name) { this.owner = owner; this.name = name; }

        public Sheets Worksheets => Sheets;

        /// <summary>The folder the workbook is saved in; empty while it has never been saved.</summary>
        public string Path => FullName == null ? "" : System.IO.Path.GetDirectoryName(FullName);

        public void SaveAs(string filename)
        {
            FullName = System.IO.Path.GetFullPath(filename);
            Save();
        }

        /// <summary>Writes every sheet's cells, tab-separated per row; a never-saved workbook goes to the temporary folder.</summary>
        public void Save()
        {
            if (FullName == null) FullName = System.IO.Path.Combine(System.IO.Path.GetTempPath(), name + ".txt");
            var sb = new StringBuilder(Marker + " (Excel stand-in: each sheet follows a \\sheet line, one row per line, cells tab-separated)\n");
            foreach (Worksheet s in Sheets.List)
            {
                sb.Append(SheetLine).Append('\n');
                int rows = s.Values.Keys.Select(k => k.Item1).DefaultIfEmpty(0).Max();
                int cols = s.Values.Keys.Select(k => k.Item2).DefaultIfEmpty(0).Max();
                for (int r = 1; r <= rows; r++)
                    sb.Append(string.Join("\t", Enumerable.Range(1, cols).Select(c => Escape(s.Values.TryGetValue((r, c), out object v) ? v : null)))).Append('\n');
            }
            File.WriteAllText(FullName, sb.ToString(), Encoding.UTF8);
        }

        static string Escape(object v)
        {
            string s = v is IFormattable f ? f.ToString(v is double ? "R" : null, CultureInfo.InvariantCulture) : v?.ToString() ?? "";
            return s.Replace("\\", "\\\\").Replace("\t", "\\t").Replace("\n", "\\n").Replace("\r", "\\r");
        }

        /// <summary>Closes the workbook, saving it first when saveChanges is True.</summary>
        public void Close(object saveChanges = null)
        {
            if (saveChanges is bool b && b) Save();
            owner.List.Remove(this);
        }
    }

    public class Sheets
    {
        internal readonly List<Worksheet> List = new List<Worksheet>();
        public object this[object index] => List[Convert.ToInt32(index) - 1];
    }

    public class Worksheet
    {
        internal readonly Dictionary<(int, int), object> Values = new Dictionary<(int, int), object>();

        public Range Cells => new Range(this, 1, 1, int.MaxValue, int.MaxValue);
        public Range Columns => Cells;

        /// <summary>The block between two cell addresses such as "$A$1" (cell2 omitted: the one cell).</summary>
        public Range Range(object cell1, object cell2 = null)
        {
            var (r1, c1) = Excel.Range.Parse(cell1.ToString());
            var (r2, c2) = cell2 == null ? (r1, c1) : Excel.Range.Parse(cell2.ToString());
            return new Range(this, Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2));
        }
    }

    public class Font
    {
        /// <summary>Kept while the workbook is open; the text form holds values only.</summary>
        public bool Bold { get; set; }
    }

    public class Range
    {
        readonly Worksheet sheet;
        readonly int row1, col1, row2, col2;

        internal Range(Worksheet sheet, int row1, int col1, int row2, int col2)
        { this.sheet = sheet; this.row1 = row1; this.col1 = col1; this.row2 = row2; this.col2 = col2; }

        /// <summary>The cell at row and column (1-based) counted from this range's top left.</summary>
        public Range this[object row, object column]
        {
            get
            {
                int r = row1 + Convert.ToInt32(row) - 1, c = col1 + Convert.ToInt32(column) - 1;
                return new Range(sheet, r, c, r, c);
            }
        }

        public Font Font { get; } = new Font();
        public Range Columns => this;

        /// <summary>Column widths are not part of the text form, so there is nothing to fit.</summary>
        public object AutoFit() => true;

        /// <summary>The absolute address of the top-left cell, such as "$B$3".</summary>
        public string Address()
        {
            string letters = "";
            for (int c = col1; c > 0; c = (c - 1) / 26) letters = (char)('A' + (c - 1) % 26) + letters;
            return "$" + letters + "$" + row1;
        }

        internal static (int, int) Parse(string address)
        {
            string a = address.Replace("$", "").ToUpperInvariant();
            int i = 0, col = 0;
            for (; i < a.Length && char.IsLetter(a[i]); i++) col = col * 26 + (a[i] - 'A' + 1);
            return (int.Parse(a.Substring(i), CultureInfo.InvariantCulture), col);
        }

        /// <summary>Get: the top-left cell's value (Nothing when empty). Set: a 2-D array fills the block from its
        /// top left, a 1-D array fills each row, a single value fills every cell.</summary>
        public object Value
        {
            get => sheet.Values.TryGetValue((row1, col1), out object v) ? v : null;
            set
            {
                for (int r = row1; r <= row2; r++)
                    for (int c = col1; c <= col2; c++)
                    {
                        object v = value;
                        if (value is Array a && a.Rank == 2)
                        {
                            int i = a.GetLowerBound(0) + r - row1, j = a.GetLowerBound(1) + c - col1;
                            if (i > a.GetUpperBound(0) || j > a.GetUpperBound(1)) continue;
                            v = a.GetValue(i, j);
                        }
                        else if (value is Array b)
                        {
                            int j = b.GetLowerBound(0) + c - col1;
                            if (j > b.GetUpperBound(0)) continue;
                            v = b.GetValue(j);
                        }
                        if (v == null || v as string == "") sheet.Values.Remove((r, c));
                        else sheet.Values[(r, c)] = v;
                    }
            }
        }
    }
}
