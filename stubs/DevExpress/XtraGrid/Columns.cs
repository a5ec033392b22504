// Stands in for the DevExpress XtraGrid vendor library (grid columns and their collections, sort and summary data).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid
{
    /// <summary>
    /// ColumnSortMode has only Default and Custom in this stub, while the DevExpress enum also has
    /// Value and DisplayText.
    /// </summary>
    public enum ColumnSortMode { Default, Custom }

    public class GridColumnSummaryItem
    {
        public GridColumnSummaryItem() { }
        public GridColumnSummaryItem(SummaryItemType summaryType, string fieldName, string displayFormat) { SummaryType = summaryType; FieldName = fieldName; DisplayFormat = displayFormat; }
        public SummaryItemType SummaryType { get; set; } = SummaryItemType.None;
        public string FieldName { get; set; } = "";
        public string DisplayFormat { get; set; } = "";
        public object Tag { get; set; }
    }
}

namespace DevExpress.XtraGrid.Columns
{
    /// <summary>
    /// FixedStyle here has no Right member, which the DevExpress enum has.
    /// </summary>
    public enum FixedStyle { None, Left }

    public class OptionsColumn : ViewBaseOptions
    {
        public bool AllowEdit { get => Get<bool>(true); set => Set(value); }
        public bool ReadOnly { get => Get<bool>(default); set => Set(value); }
        public DefaultBoolean AllowSort { get => Get<DefaultBoolean>(DefaultBoolean.Default); set => Set(value); }
        public bool AllowMove { get => Get<bool>(true); set => Set(value); }
        public bool AllowGroup { get => Get<bool>(true); set => Set(value); }
    }

    public class ColumnFilterInfo
    {
        public string FilterString { get; set; } = "";
    }

    public class GridColumn : Component
    {
        bool visible;
        int visibleIndex = -1;
        ColumnSortOrder sortOrder;
        internal readonly Dictionary<int, object> UnboundValues = new Dictionary<int, object>();

        public ColumnView View { get; internal set; }
        public string Name { get; set; } = "";
        public string FieldName { get; set; } = "";
        string caption = "";
        int width = 75;
        public string Caption { get => caption; set { caption = value ?? ""; Changed(); } }
        public object Tag { get; set; }
        public string ToolTip { get; set; } = "";
        public int Width { get => width; set { width = value; Changed(); } }
        internal int WidthCore { set => width = value; }
        public int MinWidth { get; set; } = 20;
        public int ImageIndex { get; set; } = -1;
        public System.Drawing.StringAlignment ImageAlignment { get; set; }
        public FixedStyle Fixed { get; set; }
        public ColumnSortMode SortMode { get; set; }
        public DevExpress.XtraEditors.Repository.RepositoryItem ColumnEdit { get; set; }
        /// <summary>
        /// RealColumnEdit only returns ColumnEdit, so it is null when no editor is assigned, unlike
        /// DevExpress, which supplies the default editor for the column's data type.
        /// </summary>
        public DevExpress.XtraEditors.Repository.RepositoryItem RealColumnEdit => ColumnEdit;
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public GridColumn() { OptionsColumn.Changed += (s, e) => Changed(); }
        public ColumnFilterInfo FilterInfo { get; set; } = new ColumnFilterInfo();
        public GridColumnSummaryItem SummaryItem { get; } = new GridColumnSummaryItem();
        public GridSummaryItemCollection Summary { get; } = new GridSummaryItemCollection();

        public bool Visible
        {
            get => visible;
            set
            {
                if (visible == value) return;
                visible = value;
                if (value && visibleIndex < 0) visibleIndex = View?.Columns.Cast<GridColumn>().Count(c => c != this && c.Visible) ?? 0;
                if (!value) visibleIndex = -1;
                Changed();
            }
        }

        public int VisibleIndex
        {
            get => visibleIndex;
            set
            {
                if (visibleIndex == value) return;
                visibleIndex = value;
                visible = value >= 0;
                Changed();
            }
        }

        public ColumnSortOrder SortOrder
        {
            get => sortOrder;
            set { if (sortOrder == value) return; sortOrder = value; View?.OnColumnSortChanged(this); }
        }
        internal ColumnSortOrder SortOrderCore { set => sortOrder = value; }

        internal GridColumn Clone()
        {
            var c = (GridColumn)Activator.CreateInstance(GetType());
            c.Name = Name; c.FieldName = FieldName; c.caption = caption; c.Tag = Tag; c.ToolTip = ToolTip; c.width = width; c.MinWidth = MinWidth;
            c.ImageIndex = ImageIndex; c.ImageAlignment = ImageAlignment; c.Fixed = Fixed; c.SortMode = SortMode; c.ColumnEdit = ColumnEdit;
            c.DisplayFormat.FormatType = DisplayFormat.FormatType; c.DisplayFormat.FormatString = DisplayFormat.FormatString; c.DisplayFormat.Format = DisplayFormat.Format;
            c.AppearanceCell.Assign(AppearanceCell); c.AppearanceHeader.Assign(AppearanceHeader); c.OptionsColumn.Assign(OptionsColumn);
            c.visible = visible; c.visibleIndex = visibleIndex;
            return c;
        }

        internal string GetTextCaption() => string.IsNullOrEmpty(Caption) ? FieldName : Caption;
        public void BestFit() { if (View != null && View.Shows && View.ShownIndex(this) is int i && i >= 0) View.GridControl.Table.AutoResizeColumn(i); }
        void Changed() { if (View != null && View.LockCount == 0 && View.Shows) View.RebuildTable(); }
        public override string ToString() => GetTextCaption();
    }

    public class GridSummaryItemCollection : List<GridColumnSummaryItem>
    {
        public void AddRange(GridColumnSummaryItem[] items) => base.AddRange(items);
        public GridColumnSummaryItem Add(SummaryItemType type, string fieldName, string displayFormat)
        {
            var i = new GridColumnSummaryItem(type, fieldName, displayFormat);
            Add(i);
            return i;
        }
    }

    public class GridColumnCollection : CollectionBase, IEnumerable<GridColumn>
    {
        public GridColumnCollection(ColumnView view) { View = view; }
        public ColumnView View { get; }
        public GridColumn this[int index] => (GridColumn)List[index];
        public GridColumn this[string fieldName] => ColumnByFieldName(fieldName);
        public GridColumn ColumnByFieldName(string fieldName) => this.FirstOrDefault(c => c.FieldName == fieldName);
        public int Add(GridColumn column) => List.Add(column);
        public void AddRange(GridColumn[] columns) { foreach (var c in columns) Add(c); }
        public void Remove(GridColumn column) => List.Remove(column);
        public bool Contains(GridColumn column) => List.Contains(column);
        public int IndexOf(GridColumn column) => List.IndexOf(column);
        protected override void OnInsertComplete(int index, object value) { ((GridColumn)value).View = View; if (((GridColumn)value).Visible && View.LockCount == 0 && View.Shows) View.RebuildTable(); }
        protected override void OnRemoveComplete(int index, object value) { ((GridColumn)value).View = null; if (View.Shows) View.RebuildTable(); }
        protected override void OnClearComplete() { if (View.Shows) View.RebuildTable(); }
        public new IEnumerator<GridColumn> GetEnumerator() => InnerList.Cast<GridColumn>().GetEnumerator();
        IEnumerator<GridColumn> IEnumerable<GridColumn>.GetEnumerator() => GetEnumerator();
    }

    public class GridColumnReadOnlyCollection : ReadOnlyCollectionBase, IEnumerable<GridColumn>
    {
        public GridColumnReadOnlyCollection(IEnumerable<GridColumn> columns) { foreach (var c in columns) InnerList.Add(c); }
        public GridColumn this[int index] => (GridColumn)InnerList[index];
        public new IEnumerator<GridColumn> GetEnumerator() => InnerList.Cast<GridColumn>().GetEnumerator();
        IEnumerator<GridColumn> IEnumerable<GridColumn>.GetEnumerator() => GetEnumerator();
    }

    public class GridColumnSortInfo
    {
        public GridColumnSortInfo(GridColumn column, ColumnSortOrder sortOrder) { Column = column; SortOrder = sortOrder; }
        public GridColumn Column { get; }
        public ColumnSortOrder SortOrder { get; }
    }

    public class GridColumnSortInfoCollection : List<GridColumnSortInfo>
    {
        public GridColumnSortInfo Add(GridColumn column, ColumnSortOrder sortOrder)
        {
            RemoveAll(s => s.Column == column);
            column.SortOrderCore = sortOrder;
            var i = new GridColumnSortInfo(column, sortOrder);
            Add(i);
            column.View?.RefreshData();
            return i;
        }
    }
}
