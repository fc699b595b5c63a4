// Stand-in for Infragistics.Win.UltraWinGrid (the Infragistics WinForms grid is not served): only the members DalreLia's
// frmMain calls. UltraGrid shows one DataGridView per band, stacked; a child band shows the rows of the current row of
// its parent band (child rows are the parent row's property or DataSet relation named by the band key). Column Hidden,
// Header.Caption, Format, NullText, VisiblePosition, Width, right alignment and value lists are honoured; a cell is
// editable unless AllowUpdate is False, CellActivation is NoEdit or CellClickAction is RowSelect.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGrid : UserControl, ISupportInitialize
    {
        sealed class View { public UltraGridBand Band; public DataGridView Grid; public View Parent; public UltraGridRow ParentRow; public object Last; }
        sealed class Box { public object Value { get; set; } }
        readonly List<View> views = new List<View>();
        object src;

        public UltraGridLayout DisplayLayout { get; } = new UltraGridLayout();
        public event EventHandler<CellEventArgs> AfterCellUpdate;
        public event EventHandler<DoubleClickRowEventArgs> DoubleClickRow;
        public object DataSource { get => src; set => SetDataBinding(value, null, true); }
        /// <summary>
        /// Both do nothing in this stub; UltraGrid uses the pair to defer applying designer
        /// settings until EndInit.
        /// </summary>
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }

        // hideNewColumns is taken as true, as every caller passes it: only the layout's columns are shown
        // when the band has any.
        public void SetDataBinding(object dataSource, string dataMember, bool hideNewColumns)
        {
            src = dataSource;
            if (views.Count == 0) Build();
            Bind(views[0], dataSource is DataSet ds && string.IsNullOrEmpty(dataMember) ? ds.Tables[0].DefaultView
                : dataSource == null ? null : ListBindingHelper.GetList(dataSource, dataMember) as IList);
            Follow(views[0], true);
        }

        void Build()
        {
            var layout = DisplayLayout;
            if (layout.Bands.Count == 0) layout.Bands.Add(new UltraGridBand("Band 0", -1));
            var tlp = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 1, RowCount = layout.Bands.Count };
            foreach (var b in layout.Bands)
            {
                var g = new DataGridView { Dock = DockStyle.Fill, AutoGenerateColumns = false, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
                    RowHeadersVisible = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false, BackgroundColor = SystemColors.Window,
                    AutoSizeColumnsMode = layout.AutoFitStyle == AutoFitStyle.ResizeAllColumns ? DataGridViewAutoSizeColumnsMode.Fill : DataGridViewAutoSizeColumnsMode.None };
                var v = new View { Band = b, Grid = g, Parent = b.ParentIndex >= 0 ? views[b.ParentIndex] : null };
                object old = null;
                g.CurrentCellChanged += (s, e) => Follow(v, false);
                g.CellBeginEdit += (s, e) => { e.Cancel = !Editable(b, Col(g, e.ColumnIndex)); old = Cell(v, e.RowIndex, e.ColumnIndex).Value; };
                g.CellEndEdit += (s, e) => { var c = Cell(v, e.RowIndex, e.ColumnIndex); if (!Equals(old, c.Value)) AfterCellUpdate?.Invoke(this, new CellEventArgs(c)); };
                g.CellDoubleClick += (s, e) => { if (e.RowIndex >= 0) DoubleClickRow?.Invoke(this, new DoubleClickRowEventArgs(Row(v, e.RowIndex))); };
                g.CellFormatting += (s, e) =>
                {
                    var c = Col(g, e.ColumnIndex);
                    var text = (e.Value == null || e.Value is DBNull) ? c.NullText : layout.ValueLists.FirstOrDefault(x => x.Id == c.ValueListId)?.ValueListItems.FirstOrDefault(x => Equals(x.DataValue, e.Value))?.DisplayText;
                    if (text != null) { e.Value = text; e.FormattingApplied = true; }
                };
                g.DataError += (s, e) => { };
                tlp.RowStyles.Add(new RowStyle(SizeType.Percent, b.ParentIndex < 0 ? 2 : 1));
                tlp.Controls.Add(g);
                views.Add(v);
            }
            Controls.Add(tlp);
        }

        bool Editable(UltraGridBand b, UltraGridColumn c)
        {
            var o = DisplayLayout.Override;
            var upd = b.Override.AllowUpdate != DefaultableBoolean.Default ? b.Override.AllowUpdate : o.AllowUpdate;
            var click = c.CellClickAction != CellClickAction.Default ? c.CellClickAction : b.Override.CellClickAction != CellClickAction.Default ? b.Override.CellClickAction : o.CellClickAction;
            return upd != DefaultableBoolean.False && c.CellActivation != Activation.NoEdit && click != CellClickAction.RowSelect;
        }

        static UltraGridColumn Col(DataGridView g, int i) => (UltraGridColumn)g.Columns[i].Tag;
        UltraGridCell Cell(View v, int r, int c) => new UltraGridCell(Row(v, r), Col(v.Grid, c));
        UltraGridRow Row(View v, int r)
        {
            var o = v.Grid.Rows[r].DataBoundItem;
            return new UltraGridRow(DisplayLayout, v.Band, o is Box x ? x.Value : o, v.ParentRow);
        }

        // Rebinds the child bands of v to the current row of v.
        void Follow(View v, bool force)
        {
            var r = v.Grid.CurrentRow;
            var row = r == null || r.Index < 0 ? null : Row(v, r.Index);
            if (!force && row?.ListObject == v.Last) return;
            v.Last = row?.ListObject;
            foreach (var c in views.Where(x => x.Parent == v))
            {
                c.ParentRow = row;
                Bind(c, row == null ? null : UltraGridRow.Kids(row.ListObject, c.Band.Key));
                Follow(c, true);
            }
        }

        void Bind(View v, IList list)
        {
            var t = list == null ? null : ListBindingHelper.GetListItemType(list);
            if (t == typeof(string) || t != null && t.IsPrimitive) list = list.Cast<object>().Select(o => new Box { Value = o }).ToList();
            var g = v.Grid;
            if (list != null && g.Columns.Count == 0)
            {
                var props = ListBindingHelper.GetListItemProperties(list);
                var cols = v.Band.Columns.Count > 0 ? v.Band.Columns.ToList() : props.Cast<PropertyDescriptor>().Select(p => new UltraGridColumn(p.Name)).ToList();
                foreach (var c in cols.Where(c => !c.Hidden).OrderBy(c => c.Header.VisiblePosition))
                {
                    var p = props[c.Key];
                    if (p == null || p.PropertyType != typeof(string) && typeof(IEnumerable).IsAssignableFrom(p.PropertyType)) continue;
                    var dc = new DataGridViewTextBoxColumn { Name = c.Key, DataPropertyName = c.Key, Tag = c, HeaderText = c.Header.Caption ?? c.Key };
                    if (c.Width > 0) { dc.Width = c.Width; dc.FillWeight = c.Width; }
                    if (c.MinWidth > 2) dc.MinimumWidth = c.MinWidth;
                    dc.DefaultCellStyle.Format = c.Format ?? "";
                    if (c.CellAppearance?.TextHAlignAsString == "Right") dc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
                    if (c.Header.Appearance?.TextHAlignAsString == "Right") dc.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight;
                    g.Columns.Add(dc);
                }
            }
            g.DataSource = list;
        }
    }

    // Layout and appearance settings are plain fields; Bands, AutoFitStyle, Override.AllowUpdate/CellClickAction and ValueLists are used.
    public class UltraGridLayout
    {
        public Appearance Appearance;
        public AutoFitStyle AutoFitStyle;
        public UIElementBorderStyle BorderStyle;
        public DefaultableBoolean CaptionVisible;
        public int MaxColScrollRegions, MaxRowScrollRegions;
        public ScrollBounds ScrollBounds;
        public ScrollStyle ScrollStyle;
        public BandsCollection Bands { get; } = new BandsCollection();
        public BandsCollection BandsSerializer => Bands;
        public GroupByBox GroupByBox { get; } = new GroupByBox();
        public UltraGridOverride Override { get; } = new UltraGridOverride();
        public List<ValueList> ValueLists { get; } = new List<ValueList>();
    }

    public class GroupByBox { public Appearance Appearance, BandLabelAppearance, PromptAppearance; public UIElementBorderStyle BorderStyle; }

    public class UltraGridOverride
    {
        public Appearance ActiveCellAppearance, ActiveRowAppearance, CardAreaAppearance, CellAppearance, GroupByRowAppearance, HeaderAppearance,
            RowAppearance, RowSelectorAppearance, TemplateAddRowAppearance;
        public AllowAddNew AllowAddNew;
        public AllowColMoving AllowColMoving;
        public AllowColSwapping AllowColSwapping;
        public AllowRowSummaries AllowRowSummaries;
        public DefaultableBoolean AllowDelete, AllowRowFiltering, AllowUpdate, RowSelectors;
        public UIElementBorderStyle BorderStyleCell, BorderStyleRow;
        public CellClickAction CellClickAction;
        public int CellPadding;
        public ShowExpansionIndicator ExpansionIndicator;
        public HeaderClickAction HeaderClickAction;
        public HeaderStyle HeaderStyle;
        public MergedCellStyle MergedCellStyle;
        public RowSizing RowSizing;
        public SelectType SelectTypeCell, SelectTypeCol, SelectTypeRow;
    }

    public class BandsCollection : KeyedCollection<string, UltraGridBand> { protected override string GetKeyForItem(UltraGridBand b) => b.Key; }

    public class ColumnsCollection : KeyedCollection<string, UltraGridColumn>
    {
        protected override string GetKeyForItem(UltraGridColumn c) => c.Key;
        public void AddRange(object[] columns) { foreach (UltraGridColumn c in columns) Add(c); }
    }

    public class UltraGridBand
    {
        public UltraGridBand(string key, int parentIndex) { Key = key; ParentIndex = parentIndex; }
        public string Key { get; }
        internal int ParentIndex { get; }
        public ColumnsCollection Columns { get; } = new ColumnsCollection();
        public UltraGridOverride Override { get; } = new UltraGridOverride();
    }

    public class ColumnHeader { public string Caption; public object Editor; public int VisiblePosition; public Appearance Appearance; }

    public class UltraGridColumn
    {
        public UltraGridColumn(string key) { Key = key; }
        public UltraGridColumn(string key, int position, object valueList, int valueListHash, SortIndicator sort, bool hidden) : this(key) { Hidden = hidden; }
        public UltraGridColumn(string key, int position, int valueListId) : this(key) { ValueListId = valueListId; }
        public string Key { get; }
        internal int ValueListId { get; }
        public ColumnHeader Header { get; } = new ColumnHeader();
        public int Width, MaxWidth, MinWidth;
        public bool Hidden;
        public string Format, NullText;
        public Appearance CellAppearance;
        public Activation CellActivation;
        public CellClickAction CellClickAction;
    }

    // Default indexer by key, for Row.Cells("key") and Row.ChildBands("key").
    public class KeyedItems<T>
    {
        readonly Func<string, T> get;
        internal KeyedItems(Func<string, T> get) { this.get = get; }
        public T this[string key] => get(key);
    }

    public class UltraGridRow
    {
        readonly UltraGridLayout layout;
        internal UltraGridRow(UltraGridLayout layout, UltraGridBand band, object listObject, UltraGridRow parentRow)
        { this.layout = layout; Band = band; ListObject = listObject; ParentRow = parentRow; }
        public UltraGridBand Band { get; }
        public object ListObject { get; }
        public UltraGridRow ParentRow { get; }
        /// <summary>
        /// Always true here because this stub has no group-by rows; in UltraGrid a group-by row
        /// reports false.
        /// </summary>
        public bool IsDataRow => true;
        public KeyedItems<UltraGridCell> Cells => new KeyedItems<UltraGridCell>(k => new UltraGridCell(this, Band.Columns.Contains(k) ? Band.Columns[k] : new UltraGridColumn(k)));
        public KeyedItems<UltraGridChildBand> ChildBands => new KeyedItems<UltraGridChildBand>(k => new UltraGridChildBand(Kids(ListObject, k).Cast<object>()
            .Select(o => new UltraGridRow(layout, layout.Bands.Contains(k) ? layout.Bands[k] : new UltraGridBand(k, -1), o, this)).ToList()));

        // A list's item of a simple type (a string) is shown as one column "Value".
        internal object Get(string key)
        {
            var p = TypeDescriptor.GetProperties(ListObject)[key];
            return p != null ? p.GetValue(ListObject) : key == "Value" ? ListObject : null;
        }

        internal static IList Kids(object o, string key)
        {
            var v = TypeDescriptor.GetProperties(o)[key]?.GetValue(o);
            return v as IList ?? (v as IListSource)?.GetList() ?? new object[0];
        }
    }

    public class UltraGridChildBand
    {
        internal UltraGridChildBand(List<UltraGridRow> rows) { Rows = rows; }
        public List<UltraGridRow> Rows { get; }
    }

    public class UltraGridCell
    {
        internal UltraGridCell(UltraGridRow row, UltraGridColumn column) { Row = row; Column = column; }
        public UltraGridRow Row { get; }
        public UltraGridColumn Column { get; }
        public UltraGridBand Band => Row.Band;
        /// <summary>
        /// Read-only here; UltraGrid's cell Value can also be set, which writes through to the
        /// bound row.
        /// </summary>
        public object Value => Row.Get(Column.Key);
    }

    public class CellEventArgs : EventArgs
    {
        public CellEventArgs(UltraGridCell cell) { Cell = cell; }
        public UltraGridCell Cell { get; }
    }

    public class DoubleClickRowEventArgs : EventArgs
    {
        public DoubleClickRowEventArgs(UltraGridRow row) { Row = row; }
        public UltraGridRow Row { get; }
    }

    /// <summary>
    /// These enums hold only the values that callers use; the Infragistics enums have more, for
    /// example Activation also has ActivateOnly and Disabled, and AutoFitStyle has
    /// ExtendLastColumn.
    /// </summary>
    public enum AutoFitStyle { None, ResizeAllColumns }
    public enum ShowExpansionIndicator { Default, CheckOnExpand }
    public enum Activation { AllowEdit, NoEdit }
    public enum CellClickAction { Default, RowSelect, EditAndSelectText }
    public enum SortIndicator { None, Ascending }
    public enum AllowAddNew { Default, No }
    public enum AllowColMoving { Default, WithinBand }
    public enum AllowColSwapping { Default, WithinBand }
    public enum AllowRowSummaries { Default, False }
    public enum HeaderClickAction { Default, SortMulti }
    public enum MergedCellStyle { Default, Always }
    public enum RowSizing { Default, Fixed }
    public enum SelectType { Default, None, Single }
    public enum ScrollBounds { Default, ScrollToFill }
    public enum ScrollStyle { Default, Immediate }
}
