// Stand-in for the outside ObjectListView control: a ListView whose rows are model objects shown through column aspects.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace BrightIdeasSoftware
{
    public delegate object GroupKeyGetterDelegate(object rowObject);

    public class AfterSortingEventArgs : EventArgs { }

    public class FormatRowEventArgs : EventArgs
    {
        public object Model { get; internal set; }
        public ListViewItem Item { get; internal set; }
    }

    public class ToolTipShowingEventArgs : EventArgs
    {
        public object Model { get; internal set; }
        public string Title { get; set; }
        public string Text { get; set; }
    }

    /// <summary>A column that shows the member named AspectName of each row's model.</summary>
    public class OLVColumn : ColumnHeader
    {
        public string AspectName { get; set; }
        public bool FillsFreeSpace { get; set; }
        public bool Groupable { get; set; } = true;
        public int MaximumWidth { get; set; } = -1;
        public int MinimumWidth { get; set; }
        public GroupKeyGetterDelegate GroupKeyGetter { get; set; }

        /// <summary>The value of the model's property, field or parameterless method named AspectName.</summary>
        public object GetValue(object model)
        {
            if (model == null || string.IsNullOrEmpty(AspectName)) return null;
            const BindingFlags flags = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.FlattenHierarchy;
            Type t = model.GetType();
            PropertyInfo p = t.GetProperty(AspectName, flags, null, null, Type.EmptyTypes, null);
            if (p != null) return p.GetValue(model, null);
            FieldInfo f = t.GetField(AspectName, flags);
            if (f != null) return f.GetValue(model);
            MethodInfo m = t.GetMethod(AspectName, flags, null, Type.EmptyTypes, null);
            return m?.Invoke(model, null);
        }

        public string GetText(object model) => GetValue(model)?.ToString() ?? "";

        public object GetGroupKey(object model) => GroupKeyGetter != null ? GroupKeyGetter(model) : GetText(model);
    }

    public class ObjectListView : ListView, ISupportInitialize
    {
        readonly ToolTip tip = new ToolTip();
        ListViewItem tipItem;
        OLVColumn sortColumn;
        SortOrder sortOrder = SortOrder.Ascending;

        public List<OLVColumn> AllColumns { get; } = new List<OLVColumn>();
        public bool ShowCommandMenuOnRightClick { get; set; }

        public event EventHandler<AfterSortingEventArgs> AfterSorting;
        public event EventHandler<FormatRowEventArgs> FormatRow;
        public event EventHandler<ToolTipShowingEventArgs> CellToolTipShowing;

        public void BeginInit() { }
        public void EndInit() { }

        IEnumerable<OLVColumn> ShownColumns => Columns.OfType<OLVColumn>();

        /// <summary>The model of the one selected row; Nothing when no row or several rows are selected.</summary>
        public object SelectedObject
        {
            get => SelectedItems.Count == 1 ? SelectedItems[0].Tag : null;
            set
            {
                foreach (ListViewItem item in Items) item.Selected = value != null && ReferenceEquals(item.Tag, value);
                ListViewItem sel = ItemOf(value);
                if (sel != null) sel.Focused = true;
            }
        }

        ListViewItem ItemOf(object model) => model == null ? null : Items.Cast<ListViewItem>().FirstOrDefault(i => ReferenceEquals(i.Tag, model));

        public void AddObject(object model) => AddObjects(new[] { model });

        public void AddObjects(ICollection models)
        {
            BeginUpdate();
            foreach (object model in models)
            {
                var item = new ListViewItem { Tag = model };
                Fill(item);
                Items.Add(item);
            }
            EndUpdate();
            FillFreeSpace();
            if (sortColumn != null) Sort();
        }

        public void RemoveObject(object model) => ItemOf(model)?.Remove();

        public void ClearObjects()
        {
            Items.Clear();
            Groups.Clear();
        }

        public void EnsureModelVisible(object model) => ItemOf(model)?.EnsureVisible();

        public void RefreshSelectedObjects()
        {
            foreach (ListViewItem item in SelectedItems) Fill(item);
        }

        /// <summary>Writes the row's cells from its model's aspects, then lets FormatRow colour it.</summary>
        void Fill(ListViewItem item)
        {
            string[] texts = ShownColumns.Select(c => c.GetText(item.Tag)).ToArray();
            item.SubItems.Clear();
            item.Text = texts.Length > 0 ? texts[0] : "";
            for (int i = 1; i < texts.Length; i++) item.SubItems.Add(texts[i]);
            item.ForeColor = ForeColor;
            item.BackColor = BackColor;
            FormatRow?.Invoke(this, new FormatRowEventArgs { Model = item.Tag, Item = item });
        }

        /// <summary>Sorts the rows by the sort column (the first column until a header is clicked) and, when that
        /// column is groupable, puts them in groups by its GroupKeyGetter.</summary>
        public new void Sort()
        {
            sortColumn = sortColumn ?? ShownColumns.FirstOrDefault();
            if (sortColumn == null) return;
            OLVColumn col = sortColumn;
            int sign = sortOrder == SortOrder.Descending ? -1 : 1;
            BeginUpdate();
            Groups.Clear();
            if (col.Groupable)
            {
                var keys = Items.Cast<ListViewItem>().ToDictionary(i => i, i => col.GetGroupKey(i.Tag)?.ToString() ?? "");
                foreach (string key in keys.Values.Distinct().OrderBy(k => k, Comparer<string>.Create((a, b) => sign * Compare(a, b))))
                    Groups.Add(key, key);
                foreach (var pair in keys) pair.Key.Group = Groups[pair.Value];
            }
            else foreach (ListViewItem item in Items) item.Group = null;
            ListViewItemSorter = Comparer<ListViewItem>.Create((a, b) =>
            {
                int c = col.Groupable ? Compare(a.Group?.Name, b.Group?.Name) : 0;
                return sign * (c != 0 ? c : Compare(col.GetValue(a.Tag), col.GetValue(b.Tag)));
            });
            base.Sort();
            EndUpdate();
            AfterSorting?.Invoke(this, new AfterSortingEventArgs());
        }

        static int Compare(object a, object b)
        {
            if (a is IComparable ca && b != null && a.GetType() == b.GetType()) return ca.CompareTo(b);
            return string.Compare(a?.ToString(), b?.ToString(), StringComparison.CurrentCultureIgnoreCase);
        }

        protected override void OnColumnClick(ColumnClickEventArgs e)
        {
            var col = Columns[e.Column] as OLVColumn;
            sortOrder = col == sortColumn && sortOrder == SortOrder.Ascending ? SortOrder.Descending : SortOrder.Ascending;
            sortColumn = col;
            Sort();
            base.OnColumnClick(e);
        }

        protected override void OnColumnWidthChanged(ColumnWidthChangedEventArgs e)
        {
            base.OnColumnWidthChanged(e);
            if (Columns[e.ColumnIndex] is OLVColumn c)
            {
                if (c.Width < c.MinimumWidth) c.Width = c.MinimumWidth;
                else if (c.MaximumWidth >= 0 && c.Width > c.MaximumWidth) c.Width = c.MaximumWidth;
                else if (!c.FillsFreeSpace) FillFreeSpace();
            }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            FillFreeSpace();
        }

        /// <summary>Widens the column that FillsFreeSpace over the width the other columns leave.</summary>
        void FillFreeSpace()
        {
            OLVColumn filler = ShownColumns.FirstOrDefault(c => c.FillsFreeSpace);
            if (filler == null) return;
            int others = Columns.Cast<ColumnHeader>().Where(c => c != filler).Sum(c => c.Width);
            filler.Width = Math.Max(filler.MinimumWidth, ClientSize.Width - others);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            ListViewItem item = GetItemAt(e.X, e.Y);
            if (item == tipItem) return;
            tipItem = item;
            tip.Hide(this);
            if (item == null) return;
            var args = new ToolTipShowingEventArgs { Model = item.Tag, Text = item.Text };
            CellToolTipShowing?.Invoke(this, args);
            tip.ToolTipTitle = args.Title ?? "";
            tip.Show(args.Text ?? "", this, e.X + 16, e.Y + 16);
        }

        /// <summary>With ShowCommandMenuOnRightClick, a right click offers to sort by each column.</summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (!ShowCommandMenuOnRightClick || e.Button != MouseButtons.Right || ContextMenuStrip != null) return;
            var menu = new ContextMenuStrip();
            foreach (OLVColumn c in ShownColumns.ToList())
                menu.Items.Add("Sort by " + c.Text, null, (s, a) => OnColumnClick(new ColumnClickEventArgs(c.Index)));
            menu.Show(this, e.Location);
        }
    }
}
