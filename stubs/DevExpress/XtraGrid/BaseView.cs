// Stands in for the DevExpress XtraGrid vendor library (base and column views): rows come from the bound list, shown through the grid's DataGridView.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Registrator;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using DevExpress.XtraGrid.Views.Base.ViewInfo;
using DevExpress.XtraGrid.Views.Base.Handler;

namespace DevExpress.XtraGrid.Views.Base
{
    public abstract class BaseView : Component, ISupportInitialize
    {
        GridControl grid;
        internal int LockCount;
        BaseViewInfo viewInfo;
        BaseViewPainter painter;
        BaseViewHandler handler;

        public GridControl GridControl { get => grid; set => SetGridControl(value); }
        internal virtual void SetGridControl(GridControl g) => grid = g;
        public string Name { get; set; } = "";
        public DevExpress.XtraEditors.Controls.BorderStyles BorderStyle { get; set; }
        public object Tag { get; set; }
        public bool IsDetailView => ParentView != null;
        public BaseView ParentView { get; internal set; }
        readonly DevExpress.LookAndFeel.UserLookAndFeel ownLookAndFeel = new DevExpress.LookAndFeel.UserLookAndFeel();
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel => grid?.LookAndFeel ?? ownLookAndFeel;
        internal const int GridControl_InvalidRowHandle = GridControl.InvalidRowHandle;

        protected virtual string ViewName => "BaseView";
        internal string ViewNameInternal => ViewName;

        BaseViewInfoRegistrator Registrator => grid?.RegistratorFor(this);
        public BaseViewInfo GetViewInfo() => viewInfo ??= Registrator?.CreateViewInfo(this);
        internal BaseViewPainter PainterInternal => painter ??= Registrator?.CreatePainter(this);
        internal BaseViewHandler Handler => handler ??= Registrator?.CreateHandler(this);

        public int State => LockCount;
        public virtual void BeginUpdate() => LockCount++;
        public virtual void EndUpdate() { if (LockCount > 0 && --LockCount == 0) RefreshData(); }
        /// <summary>
        /// BeginInit and EndInit do nothing in this stub, while in the library they suspend view
        /// updates and then apply them once initialization ends.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
        public virtual void RefreshData() { }
        public virtual void LayoutChanged() => RefreshData();
        public virtual void Invalidate() => grid?.Table.Invalidate();
        internal abstract void SetData(object dataSource);

        public virtual void Assign(BaseView v, bool copyEvents)
        {
            if (v == null) return;
            Name = v.Name;
            if (copyEvents) Events.AddHandlers(v.Events);
        }

        public event EventHandler Layout { add => Events.AddHandler(nameof(Layout), value); remove => Events.RemoveHandler(nameof(Layout), value); }
        public event MouseEventHandler MouseDown { add => Events.AddHandler(nameof(MouseDown), value); remove => Events.RemoveHandler(nameof(MouseDown), value); }
        public event MouseEventHandler MouseUp { add => Events.AddHandler(nameof(MouseUp), value); remove => Events.RemoveHandler(nameof(MouseUp), value); }
        public event MouseEventHandler MouseMove { add => Events.AddHandler(nameof(MouseMove), value); remove => Events.RemoveHandler(nameof(MouseMove), value); }
        public event EventHandler DoubleClick { add => Events.AddHandler(nameof(DoubleClick), value); remove => Events.RemoveHandler(nameof(DoubleClick), value); }
        protected virtual void RaiseLayout() => (Events[nameof(Layout)] as EventHandler)?.Invoke(this, EventArgs.Empty);
        internal void RaiseMouse(MouseEventArgs e, int kind)
        {
            switch (kind)
            {
                case 0: (Events[nameof(MouseDown)] as MouseEventHandler)?.Invoke(this, e); break;
                case 1: (Events[nameof(MouseUp)] as MouseEventHandler)?.Invoke(this, e); break;
                case 2: (Events[nameof(MouseMove)] as MouseEventHandler)?.Invoke(this, e); break;
                case 4: (Events[nameof(DoubleClick)] as EventHandler)?.Invoke(this, e); break;
            }
        }
    }

    public abstract class ColumnView : BaseView
    {
        protected IList List;
        PropertyDescriptorCollection props;
        int[] order = new int[0];
        int focusedRow = GridControl_InvalidRowHandle;
        GridColumn focusedColumn;
        bool syncing;

        protected ColumnView()
        {
            Columns = new GridColumnCollection(this);
            OptionsBehavior.Changed += OnOptionsChanged;
        }
        protected ColumnView(GridControl grid) : this() { SetGridControl(grid); }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridColumnCollection Columns { get; }
        public ColumnViewOptionsBehavior OptionsBehavior { get; } = new ColumnViewOptionsBehavior();
        public ColumnViewOptionsSelection OptionsSelection { get; } = new ColumnViewOptionsSelection();
        public ColumnViewOptionsFilter OptionsFilter { get; } = new ColumnViewOptionsFilter();
        ColumnViewOptionsView optionsView;
        public ColumnViewOptionsView OptionsView
        {
            get
            {
                if (optionsView == null) { optionsView = CreateOptionsView(); optionsView.Changed += OnOptionsChanged; }
                return optionsView;
            }
        }
        protected virtual ColumnViewOptionsView CreateOptionsView() => new ColumnViewOptionsView();
        public GridColumnSortInfoCollection SortInfo { get; } = new GridColumnSortInfoCollection();
        public BaseEdit ActiveEditor => inplace;
        BaseEdit inplace;
        GridColumn inplaceColumn;
        int inplaceRow;
        /// <summary>
        /// Stored only: RefreshData never filters rows by it, whereas in the library setting it
        /// filters the view.
        /// </summary>
        public string ActiveFilterString { get; set; } = "";
        public object DataSource => List;

        public override void Assign(BaseView v, bool copyEvents)
        {
            base.Assign(v, copyEvents);
            if (!(v is ColumnView cv)) return;
            BeginUpdate();
            Columns.Clear();
            CopyColumns(cv);
            OptionsView.Assign(cv.OptionsView);
            OptionsBehavior.Assign(cv.OptionsBehavior);
            OptionsSelection.Assign(cv.OptionsSelection);
            OptionsFilter.Assign(cv.OptionsFilter);
            EndUpdate();
        }
        internal virtual void CopyColumns(ColumnView source) { foreach (var c in source.Columns) Columns.Add(c.Clone()); }

        public GridColumnReadOnlyCollection VisibleColumns =>
            new GridColumnReadOnlyCollection(Columns.Cast<GridColumn>().Where(c => c.Visible).OrderBy(c => c.VisibleIndex < 0 ? int.MaxValue : c.VisibleIndex));

        internal override void SetData(object dataSource)
        {
            IList list = null;
            if (dataSource is IListSource ls) dataSource = ls.GetList();
            if (dataSource is IList l) list = l;
            else if (dataSource is IEnumerable en) list = en.Cast<object>().ToList();
            if (List is IBindingList ob) ob.ListChanged -= OnListChanged;
            List = list;
            if (List is IBindingList nb) nb.ListChanged += OnListChanged;
            props = List == null ? null : ListBindingHelper.GetListItemProperties(List);
            if (Columns.Count == 0 && props != null && !(this is BandedGrid.BandedGridView))
                PopulateColumns();
            RefreshData();
        }

        void OnListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType == ListChangedType.PropertyDescriptorChanged || e.ListChangedType == ListChangedType.PropertyDescriptorAdded || e.ListChangedType == ListChangedType.PropertyDescriptorDeleted)
                props = ListBindingHelper.GetListItemProperties(List);
            if (LockCount > 0) return;
            if (GridControl != null && GridControl.IsHandleCreated && GridControl.InvokeRequired) GridControl.BeginInvoke(new Action(RefreshData));
            else RefreshData();
        }

        void PopulateColumns()
        {
            if (props == null) return;
            foreach (PropertyDescriptor p in props)
                if (Columns[p.Name] == null) Columns.Add(new GridColumn { FieldName = p.Name, Caption = p.DisplayName, Visible = true });
        }

        /// <summary>
        /// With no grouping here, RowCount equals DataRowCount and row handles equal visible
        /// indexes; in the library, group rows get negative handles and are counted in RowCount.
        /// </summary>
        public int RowCount => order.Length;
        public int DataRowCount => order.Length;
        public bool IsValidRowHandle(int rowHandle) => rowHandle >= 0 && rowHandle < order.Length;
        public int GetRowHandle(int dataSourceIndex) => Array.IndexOf(order, dataSourceIndex) is int i && i >= 0 ? i : GridControl_InvalidRowHandle;
        public int GetDataSourceRowIndex(int rowHandle) => IsValidRowHandle(rowHandle) ? order[rowHandle] : GridControl_InvalidRowHandle;
        public int GetVisibleRowHandle(int visibleIndex) => IsValidRowHandle(visibleIndex) ? visibleIndex : GridControl_InvalidRowHandle;
        public int GetVisibleIndex(int rowHandle) => rowHandle;

        public object GetRow(int rowHandle) => IsValidRowHandle(rowHandle) && order[rowHandle] < List.Count ? List[order[rowHandle]] : null;
        public DataRow GetDataRow(int rowHandle) => (GetRow(rowHandle) as DataRowView)?.Row;
        public object GetFocusedRow() => GetRow(FocusedRowHandle);

        PropertyDescriptor Prop(string fieldName) => fieldName == null ? null : props?.Find(fieldName, true);

        public object GetRowCellValue(int rowHandle, GridColumn column) => GetRowCellValue(rowHandle, column?.FieldName);
        public object GetRowCellValue(int rowHandle, string fieldName)
        {
            var row = GetRow(rowHandle);
            var p = Prop(fieldName);
            if (row != null && p != null) return p.GetValue(row);
            var col = Columns[fieldName];
            return col != null && col.UnboundValues.TryGetValue(rowHandle, out var v) ? v : null;
        }
        public object GetFocusedRowCellValue(GridColumn column) => GetRowCellValue(FocusedRowHandle, column);
        public object GetFocusedRowCellValue(string fieldName) => GetRowCellValue(FocusedRowHandle, fieldName);
        public object FocusedValue => GetRowCellValue(FocusedRowHandle, FocusedColumn);

        public void SetRowCellValue(int rowHandle, GridColumn column, object value)
        {
            if (column == null) return;
            var row = GetRow(rowHandle);
            var p = Prop(column.FieldName);
            if (row != null && p != null && !p.IsReadOnly)
            {
                if (value != null && value != DBNull.Value && p.PropertyType != typeof(object) && !p.PropertyType.IsInstanceOfType(value))
                    value = Convert.ChangeType(value, Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType);
                p.SetValue(row, value ?? (row is DataRowView ? DBNull.Value : null));
            }
            else column.UnboundValues[rowHandle] = value;
            RaiseCellValueChanged(new CellValueChangedEventArgs(rowHandle, column, value));
            RefreshRow(rowHandle);
        }
        public void SetRowCellValue(int rowHandle, string fieldName, object value) => SetRowCellValue(rowHandle, Columns[fieldName], value);
        public void SetFocusedRowCellValue(GridColumn column, object value) => SetRowCellValue(FocusedRowHandle, column, value);
        public void SetFocusedRowCellValue(string fieldName, object value) => SetRowCellValue(FocusedRowHandle, fieldName, value);

        public string GetRowCellDisplayText(int rowHandle, string fieldName) => GetRowCellDisplayText(rowHandle, Columns[fieldName]);
        public string GetRowCellDisplayText(int rowHandle, GridColumn column)
        {
            if (column == null) return "";
            var value = GetRowCellValue(rowHandle, column);
            var text = column.ColumnEdit != null && string.IsNullOrEmpty(column.DisplayFormat.FormatString) ? column.ColumnEdit.GetDisplayText(value) : FormatValue(column, value);
            var e = new CustomColumnDisplayTextEventArgs(rowHandle, column, value, text);
            RaiseCustomColumnDisplayText(e);
            return e.DisplayText ?? "";
        }

        static string FormatValue(GridColumn column, object value)
        {
            if (value == null || value == DBNull.Value) return "";
            var fs = column.DisplayFormat.FormatString;
            if (string.IsNullOrEmpty(fs) || !(value is IFormattable f)) return Convert.ToString(value);
            try { return fs.Contains("{") ? string.Format(fs, value) : f.ToString(fs, null); } catch (FormatException) { return Convert.ToString(value); }
        }

        public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText { add => Events.AddHandler(nameof(CustomColumnDisplayText), value); remove => Events.RemoveHandler(nameof(CustomColumnDisplayText), value); }
        public event CellValueChangedEventHandler CellValueChanged { add => Events.AddHandler(nameof(CellValueChanged), value); remove => Events.RemoveHandler(nameof(CellValueChanged), value); }
        public event FocusedRowChangedEventHandler FocusedRowChanged { add => Events.AddHandler(nameof(FocusedRowChanged), value); remove => Events.RemoveHandler(nameof(FocusedRowChanged), value); }
        public event CancelEventHandler ShowingEditor { add => Events.AddHandler(nameof(ShowingEditor), value); remove => Events.RemoveHandler(nameof(ShowingEditor), value); }
        public event DevExpress.XtraEditors.Controls.InvalidValueExceptionEventHandler InvalidValueException { add => Events.AddHandler(nameof(InvalidValueException), value); remove => Events.RemoveHandler(nameof(InvalidValueException), value); }
        public bool IsEditing => inplace != null || (Shows && GridControl.Table.IsCurrentCellInEditMode);
        public event RowCellCustomDrawEventHandler CustomDrawCell { add => Events.AddHandler(nameof(CustomDrawCell), value); remove => Events.RemoveHandler(nameof(CustomDrawCell), value); }
        public event EventHandler StartSorting { add => Events.AddHandler(nameof(StartSorting), value); remove => Events.RemoveHandler(nameof(StartSorting), value); }
        public event CustomColumnSortEventHandler CustomColumnSort { add => Events.AddHandler(nameof(CustomColumnSort), value); remove => Events.RemoveHandler(nameof(CustomColumnSort), value); }
        public GridColumn[] SortedColumns => SortInfo.Select(x => x.Column).ToArray();

        protected virtual void RaiseCustomColumnDisplayText(CustomColumnDisplayTextEventArgs e) => (Events[nameof(CustomColumnDisplayText)] as CustomColumnDisplayTextEventHandler)?.Invoke(this, e);
        protected virtual void RaiseCellValueChanged(CellValueChangedEventArgs e) => (Events[nameof(CellValueChanged)] as CellValueChangedEventHandler)?.Invoke(this, e);
        protected virtual void RaiseFocusedRowChanged(int prevFocused, int focused) => (Events[nameof(FocusedRowChanged)] as FocusedRowChangedEventHandler)?.Invoke(this, new FocusedRowChangedEventArgs(prevFocused, focused));
        protected virtual void RaiseCustomDrawCell(RowCellCustomDrawEventArgs e) => (Events[nameof(CustomDrawCell)] as RowCellCustomDrawEventHandler)?.Invoke(this, e);

        public int FocusedRowHandle
        {
            get => focusedRow;
            set
            {
                if (!IsValidRowHandle(value)) value = order.Length == 0 ? GridControl_InvalidRowHandle : Math.Max(0, Math.Min(value, order.Length - 1));
                if (focusedRow == value) return;
                int prev = focusedRow;
                focusedRow = value;
                SyncCurrentCell();
                RaiseFocusedRowChanged(prev, value);
            }
        }

        public GridColumn FocusedColumn
        {
            get => focusedColumn;
            set
            {
                if (focusedColumn == value) return;
                focusedColumn = value;
                SyncCurrentCell();
            }
        }

        public int TopRowIndex
        {
            get => Shows && GridControl.Table.RowCount > 0 ? HandleAt(GridControl.TopRow, out _) : 0;
            set { int i = RowIndexOf(value); if (Shows && i >= 0 && i < GridControl.Table.RowCount) GridControl.TopRow = i; }
        }

        /// <summary>
        /// Stored but not read in this stub; in the library it controls when editor buttons show in
        /// cells.
        /// </summary>
        public ShowButtonModeEnum ShowButtonMode { get; set; }
        public int GetNextVisibleRow(int rowVisibleIndex) => rowVisibleIndex + 1 < RowCount ? rowVisibleIndex + 1 : GridControl_InvalidRowHandle;
        public virtual void AddNewRow()
        {
            if (List is IBindingList b && b.AllowNew) b.AddNew();
            else if (List != null && !List.IsFixedSize && ListBindingHelper.GetListItemType(List) is Type t && t.GetConstructor(Type.EmptyTypes) != null) List.Add(Activator.CreateInstance(t));
            RefreshData();
            FocusedRowHandle = RowCount - 1;
        }
        /// <summary>
        /// Both do nothing here, unlike the library, which opens the column's filter dropdown and
        /// the filter editor dialog.
        /// </summary>
        public void ShowFilterPopup(GridColumn column) { }
        public void ShowFilterEditor(GridColumn column) { }
        protected void RefreshRows(bool updateScrollBar, bool updateLayout) => RefreshData();
        public void MoveNext() => FocusedRowHandle = FocusedRowHandle + 1;
        /// <summary>
        /// Gives at most the focused row, as no multi-row selection is kept; the library returns
        /// every selected row handle when multi-select is on.
        /// </summary>
        public int[] GetSelectedRows() => IsValidRowHandle(FocusedRowHandle) ? new[] { FocusedRowHandle } : new int[0];
        public void ShowEditor() { if (OptionsBehavior.Editable && Shows && inplace == null) GridControl.Table.BeginEdit(true); }

        public void BeginDataUpdate() => BeginUpdate();
        public void EndDataUpdate() => EndUpdate();
        public void BeginSort() => BeginUpdate();
        public void EndSort() => EndUpdate();
        public void ClearSorting()
        {
            SortInfo.Clear();
            foreach (GridColumn c in Columns) c.SortOrderCore = ColumnSortOrder.None;
            if (LockCount == 0) RefreshData();
        }
        internal void OnColumnSortChanged(GridColumn column)
        {
            SortInfo.RemoveAll(s => s.Column == column);
            if (column.SortOrder != ColumnSortOrder.None) SortInfo.Add(new GridColumnSortInfo(column, column.SortOrder));
            if (LockCount == 0) RefreshData();
        }

        public void RefreshRow(int rowHandle) { int i = RowIndexOf(rowHandle); if (Shows && i >= 0 && i < GridControl.Table.RowCount) GridControl.Table.InvalidateRow(i); }

        internal bool Shows => GridControl != null && GridControl.MainView == this;

        public override void RefreshData()
        {
            if (LockCount > 0 || (GridControl?.IsUpdating ?? false)) return;
            var keyed = Enumerable.Range(0, List?.Count ?? 0);
            var sorts = SortInfo.Where(x => x.SortOrder != ColumnSortOrder.None && Prop(x.Column.FieldName) != null).ToList();
            if (sorts.Count > 0)
            {
                (Events[nameof(StartSorting)] as EventHandler)?.Invoke(this, EventArgs.Empty);
                keyed = keyed.OrderBy(i => i, Comparer<int>.Create((x, y) =>
                {
                    foreach (var s in sorts)
                    {
                        var p = Prop(s.Column.FieldName);
                        object v1 = p.GetValue(List[x]), v2 = p.GetValue(List[y]);
                        int r = 0;
                        bool handled = false;
                        if (s.Column.SortMode == ColumnSortMode.Custom && Events[nameof(CustomColumnSort)] != null)
                        {
                            var e = new CustomColumnSortEventArgs(s.Column, v1, v2, List[x], List[y], s.SortOrder);
                            ((CustomColumnSortEventHandler)Events[nameof(CustomColumnSort)])(this, e);
                            handled = e.Handled;
                            r = e.Result;
                        }
                        if (!handled) r = CompareValues(v1 == DBNull.Value ? null : v1, v2 == DBNull.Value ? null : v2);
                        if (r != 0) return s.SortOrder == ColumnSortOrder.Descending ? -r : r;
                    }
                    return x.CompareTo(y);
                })).ToList();
            }
            object focusedItem = GetRow(focusedRow);
            order = keyed.ToArray();
            if (Shows) RebuildTable();
            int idx = focusedItem == null ? -1 : Array.IndexOf(order, List.IndexOf(focusedItem));
            int prev = focusedRow;
            int next = idx >= 0 ? idx : order.Length == 0 ? GridControl_InvalidRowHandle : Math.Max(0, Math.Min(prev, order.Length - 1));
            focusedRow = next;
            SyncCurrentCell();
            if (next != prev || (idx < 0 && focusedItem != null)) RaiseFocusedRowChanged(prev, next);
            if (ParentView is GridView p && p.Shows && p.LockCount == 0) p.RebuildTable();
        }

        static int CompareValues(object a, object b)
        {
            if (a == null) return b == null ? 0 : -1;
            if (b == null) return 1;
            if (a is IComparable c && a.GetType() == b.GetType()) return c.CompareTo(b);
            return string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCulture);
        }

        List<GridColumn> shown = new List<GridColumn>();
        internal virtual void RebuildTable()
        {
            var t = GridControl.Table;
            syncing = true;
            try
            {
                var cols = ColumnsToShow().ToList();
                if (!cols.SequenceEqual(shown) || t.Columns.Count != cols.Count)
                {
                    t.Columns.Clear();
                    foreach (var c in cols)
                        t.Columns.Add(new DataGridViewTextBoxColumn { Name = c.FieldName ?? c.Name, Width = Math.Max(c.Width, 5), Tag = c, SortMode = DataGridViewColumnSortMode.Programmatic });
                    shown = cols;
                    RaiseLayout();
                }
                for (int i = 0; i < cols.Count; i++)
                {
                    var c = cols[i];
                    var dc = t.Columns[i];
                    dc.HeaderText = HeaderText(c);
                    dc.ReadOnly = !OptionsBehavior.Editable || !c.OptionsColumn.AllowEdit || c.OptionsColumn.ReadOnly;
                    dc.AutoSizeMode = OptionsView.ColumnAutoWidth ? DataGridViewAutoSizeColumnMode.Fill : DataGridViewAutoSizeColumnMode.NotSet;
                    if (OptionsView.ColumnAutoWidth) dc.FillWeight = Math.Max(c.Width, 1);
                    else if (dc.Width != c.Width) dc.Width = Math.Max(c.Width, 5);
                    dc.MinimumWidth = Math.Max(c.MinWidth, 2);
                }
                t.ColumnHeadersVisible = HeadersVisible;
                int lines = t.Columns.Cast<DataGridViewColumn>().Select(dc => dc.HeaderText.Split('\n').Length).DefaultIfEmpty(1).Max();
                t.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing;
                t.ColumnHeadersHeight = lines * (t.ColumnHeadersDefaultCellStyle.Font ?? t.Font).Height + 8;
                t.RowHeadersVisible = OptionsView.ShowIndicator;
                t.ReadOnly = !OptionsBehavior.Editable;
                t.RowCount = t.ColumnCount == 0 ? 0 : order.Length;
                t.Invalidate();
            }
            finally { syncing = false; }
        }

        internal void OnTableColumnWidthChanged(int index)
        {
            var c = ColumnAt(index);
            if (syncing || c == null || OptionsView.ColumnAutoWidth) return;
            c.WidthCore = GridControl.Table.Columns[index].Width;
            OnColumnWidthChangedCore(c);
        }
        internal virtual void OnColumnWidthChangedCore(GridColumn column) { }
        internal void OnOptionsChanged(object sender, EventArgs e) { if (Shows && LockCount == 0) RebuildTable(); }

        internal virtual IEnumerable<GridColumn> ColumnsToShow() => VisibleColumns;
        internal virtual string HeaderText(GridColumn c) => c.GetTextCaption();
        internal virtual bool HeadersVisible => OptionsView.ShowColumnHeaders;

        GridColumn ColumnAt(int index) => index >= 0 && index < shown.Count ? shown[index] : null;

        internal virtual int HandleAt(int index, out ColumnView view) { view = this; return index; }
        internal virtual int RowIndexOf(int rowHandle) => rowHandle;
        internal void OnCellValueNeeded(DataGridViewCellValueEventArgs e)
        {
            int h = HandleAt(e.RowIndex, out var v);
            var column = ColumnAt(e.ColumnIndex);
            e.Value = v.GetRowCellDisplayText(h, v == this ? column : v.Columns[column?.FieldName]);
        }
        internal void OnCellValuePushed(DataGridViewCellValueEventArgs e)
        {
            int h = HandleAt(e.RowIndex, out var v);
            if (v != this) return;
            try { SetRowCellValue(h, ColumnAt(e.ColumnIndex), e.Value); }
            catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is ArgumentException || ex is OverflowException)
            {
                var a = new DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs(ex.Message, ex, e.Value);
                (Events[nameof(InvalidValueException)] as DevExpress.XtraEditors.Controls.InvalidValueExceptionEventHandler)?.Invoke(this, a);
            }
        }
        internal virtual void OnCellFormatting(DataGridViewCellFormattingEventArgs e) { }
        internal virtual void OnCellPainting(DataGridViewCellPaintingEventArgs e) { }
        internal virtual void OnHeaderClick(int columnIndex) { }
        internal virtual RepositoryItem OnEditorShowing(int rowHandle, GridColumn column) => column?.ColumnEdit;
        internal virtual void OnRowPostPaint(DataGridViewRowPostPaintEventArgs e) { }
        internal virtual void OnScroll(ScrollEventArgs e) { }
        internal void OnCellBeginEdit(DataGridViewCellCancelEventArgs e)
        {
            var c = new CancelEventArgs();
            (Events[nameof(ShowingEditor)] as CancelEventHandler)?.Invoke(this, c);
            int h = HandleAt(e.RowIndex, out var v);
            e.Cancel = c.Cancel || v != this;
            if (e.Cancel) return;
            var column = ColumnAt(e.ColumnIndex);
            var item = OnEditorShowing(h, column);
            var info = item == null ? null : EditorRegistrationInfo.Default.Editors.LastOrDefault(i => i.PropertiesType == item.GetType());
            if (info == null) return;
            e.Cancel = true;
            var ed = (BaseEdit)Activator.CreateInstance(info.EditorType);
            ed.Properties.Assign(item);
            ed.EditValue = GetRowCellValue(h, column);
            ed.Bounds = GridControl.Table.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, false);
            ed.EditValueChanged += (s, a) => item.RaiseEditValueChanged(s, a);
            ed.Click += (s, a) => item.RaiseClick(s, a);
            ed.Leave += (s, a) => { item.RaiseLeave(s, a); CloseEditor(true); };
            ed.KeyDown += (s, a) => { if (a.KeyCode == Keys.Enter || a.KeyCode == Keys.Escape) CloseEditor(a.KeyCode == Keys.Enter); };
            inplace = ed;
            inplaceColumn = column;
            inplaceRow = h;
            GridControl.Controls.Add(ed);
            ed.BringToFront();
            ed.Focus();
        }

        void CloseEditor(bool post)
        {
            var ed = inplace;
            if (ed == null) return;
            inplace = null;
            if (post) SetRowCellValue(inplaceRow, inplaceColumn, ed.EditValue);
            ed.Parent?.Controls.Remove(ed);
            ed.Dispose();
        }

        internal virtual void OnTableMouse(MouseEventArgs e, int kind) => RaiseMouse(e, kind);
        internal GridColumn ShownColumn(int index) => ColumnAt(index);
        internal int ShownIndex(GridColumn c) => shown.IndexOf(c);

        internal void OnCurrentCellChanged()
        {
            if (syncing) return;
            var cell = GridControl.Table.CurrentCell;
            if (cell == null) return;
            int h = HandleAt(cell.RowIndex, out var v);
            if (v != this) return;
            syncing = true;
            try
            {
                FocusedColumn = ColumnAt(cell.ColumnIndex);
                FocusedRowHandle = h;
            }
            finally { syncing = false; }
        }

        void SyncCurrentCell()
        {
            if (syncing || !Shows) return;
            var t = GridControl.Table;
            int col = Math.Max(0, shown.IndexOf(focusedColumn));
            int row = RowIndexOf(focusedRow);
            if (row < 0 || row >= t.RowCount || col >= t.ColumnCount) return;
            syncing = true;
            try { t.CurrentCell = t[col, row]; } catch (InvalidOperationException) { } finally { syncing = false; }
        }

        public virtual void BestFitColumns()
        {
            if (Shows) GridControl.Table.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
        }

    }

    public class BaseViewPainter
    {
        public BaseViewPainter(BaseView view) { View = view; }
        public BaseView View { get; }
    }

    public enum ShowButtonModeEnum { Default, ShowAlways }
    public enum ScrollVisibility { Never, Auto }
}

namespace DevExpress.XtraGrid.Views.Base.ViewInfo
{
    public class BaseViewInfo
    {
        public BaseViewInfo(BaseView view) { View = view; }
        public BaseView View { get; }
    }

}

namespace DevExpress.XtraGrid.Views.Base.Handler
{
    using System;
    using System.Windows.Forms;

    public class BaseViewHandler
    {
        public BaseViewHandler(BaseView view) { View = view; }
        public BaseView View { get; }
        protected internal virtual bool OnMouseDown(MouseEventArgs e) => false;
        protected internal virtual bool OnMouseUp(MouseEventArgs e) => false;
        protected internal virtual bool OnMouseMove(MouseEventArgs e) => false;
        protected internal virtual void OnMouseLeave(EventArgs e) { }
        protected internal virtual void OnClick(MouseEventArgs e) { }
        protected internal virtual void OnDoubleClick(MouseEventArgs e) { }
    }

}
