// Stands in for the DevExpress XtraGrid vendor library (GridControl): a WinForms control showing its main view in a DataGridView.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using DevExpress.XtraGrid.Registrator;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid
{
    public class GridControl : UserControl, ISupportInitialize, DevExpress.LookAndFeel.ISupportLookAndFeel
    {
        public const int InvalidRowHandle = int.MinValue;
        internal readonly DataGridView Table = new DataGridView
        {
            Dock = DockStyle.Fill, VirtualMode = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            RowHeadersVisible = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false,
            AutoGenerateColumns = false, BackgroundColor = System.Drawing.SystemColors.Window
        };
        readonly InfoCollection availableViews = new InfoCollection();
        BaseView mainView;
        object dataSource;
        int updates;

        public GridControl()
        {
            Table.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True;
            Controls.Add(Table);
            RegisterAvailableViewsCore(availableViews);
            Table.CellValueNeeded += (s, e) => View?.OnCellValueNeeded(e);
            Table.CellValuePushed += (s, e) => View?.OnCellValuePushed(e);
            Table.CellFormatting += (s, e) => View?.OnCellFormatting(e);
            Table.CellPainting += (s, e) => View?.OnCellPainting(e);
            Table.CurrentCellChanged += (s, e) => View?.OnCurrentCellChanged();
            Table.ColumnHeaderMouseClick += (s, e) => View?.OnHeaderClick(e.ColumnIndex);
            Table.MouseDown += (s, e) => View?.OnTableMouse(e, 0);
            Table.MouseUp += (s, e) => View?.OnTableMouse(e, 1);
            Table.MouseMove += (s, e) => View?.OnTableMouse(e, 2);
            Table.MouseClick += (s, e) => View?.OnTableMouse(e, 3);
            Table.MouseDoubleClick += (s, e) => View?.OnTableMouse(e, 4);
            Table.MouseLeave += (s, e) => (View as Views.Grid.GridView)?.OnTableMouseLeave(e);
            Table.CellBeginEdit += (s, e) => View?.OnCellBeginEdit(e);
            Table.RowPostPaint += (s, e) => View?.OnRowPostPaint(e);
            Table.ColumnWidthChanged += (s, e) => View?.OnTableColumnWidthChanged(e.Column.Index);
            // Mono's scroll bars give no orientation: a scroll that moved the vertical offset is the vertical one.
            Table.Scroll += (s, e) => View?.OnScroll(MonoBar == null ? e : new ScrollEventArgs(e.Type, e.OldValue, e.NewValue,
                Table.VerticalScrollingOffset == e.NewValue ? ScrollOrientation.VerticalScroll : ScrollOrientation.HorizontalScroll));
            Table.DataError += (s, e) => e.ThrowException = false;
            Table.Paint += (s, e) => { if (pendingTop >= 0 && pendingTop < Table.RowCount) TopRow = pendingTop; };
        }

        /// <summary>
        /// The first row shown. Mono's DataGridView keeps FirstDisplayedScrollingRowIndex apart from the row it shows (first_row_index,
        /// moved only through its scroll bar), so there the bar is moved, at the next paint while the table or bar is hidden.
        /// </summary>
        internal int TopRow
        {
            get => pendingTop >= 0 ? pendingTop : MonoFirstRow?.GetValue(Table) is int i ? i : Table.FirstDisplayedScrollingRowIndex;
            set
            {
                Table.FirstDisplayedScrollingRowIndex = value;
                var bar = MonoBar?.GetValue(Table) as ScrollBar;
                pendingTop = bar == null || bar.Visible && Table.Visible ? -1 : value;
                if (bar == null || pendingTop >= 0) return;
                int offset = 0;
                for (int r = 0; r < value; r++) offset += Table.Rows.SharedRow(r).Height;
                if (bar.Value == Math.Min(bar.Maximum, offset)) return;
                bar.Value = Math.Min(bar.Maximum, offset);
                MonoScroll.Invoke(Table, new object[] { bar, new ScrollEventArgs(ScrollEventType.ThumbPosition, bar.Value) });
            }
        }
        int pendingTop = -1;
        static readonly System.Reflection.FieldInfo MonoFirstRow = typeof(DataGridView).GetField("first_row_index", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
        static readonly System.Reflection.FieldInfo MonoBar = typeof(DataGridView).GetField("verticalScrollBar", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
        static readonly System.Reflection.MethodInfo MonoScroll = typeof(DataGridView).GetMethod("OnVScrollBarScroll", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);

        ColumnView View => MainView as ColumnView;

        protected virtual void RegisterAvailableViewsCore(InfoCollection collection)
        {
            collection.Add(new GridInfoRegistrator());
            collection.Add(new BandedGridInfoRegistrator());
        }


        protected virtual BaseView CreateDefaultView() => CreateView("GridView");

        public BaseView CreateView(string name) => availableViews[name]?.CreateView(this);

        internal BaseViewInfoRegistrator RegistratorFor(BaseView view)
        {
            return availableViews[view.ViewNameInternal] ?? availableViews[view is Views.BandedGrid.BandedGridView ? "BandedGridView" : "GridView"];
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public BaseView MainView
        {
            get
            {
                if (mainView == null && !DesignMode) MainView = CreateDefaultView();
                return mainView;
            }
            set
            {
                if (mainView == value) return;
                mainView = value;
                if (value != null)
                {
                    value.SetGridControl(this);
                    if (!ViewCollection.Contains(value)) ViewCollection.Add(value);
                    value.SetData(dataSource);
                }
            }
        }

        public BaseView DefaultView => MainView;
        /// <summary>
        /// A view assigned to FocusedView is ignored in this stub, and the getter always returns
        /// MainView. In DevExpress, FocusedView follows focus into detail views.
        /// </summary>
        public BaseView FocusedView { get => MainView; set { } }
        public List<BaseView> Views => ViewCollection;
        public ViewRepositoryCollection ViewCollection { get; } = new ViewRepositoryCollection();
        public DevExpress.XtraEditors.Repository.RepositoryItemCollection RepositoryItems { get; } = new DevExpress.XtraEditors.Repository.RepositoryItemCollection();
        public DevExpress.Utils.ToolTipController ToolTipController { get; set; }
        public DevExpress.LookAndFeel.UserLookAndFeel LookAndFeel { get; } = new DevExpress.LookAndFeel.UserLookAndFeel();

        [DefaultValue(null), AttributeProvider(typeof(IListSource))]
        public object DataSource
        {
            get => dataSource;
            set
            {
                dataSource = value;
                if (mainView != null || !DesignMode) MainView?.SetData(value);
            }
        }

        /// <summary>
        /// This stub stores DataMember but does not pass it to the view, so the view always gets
        /// the whole DataSource. DevExpress uses DataMember to pick a list inside the source.
        /// </summary>
        public string DataMember { get; set; } = "";

        public void BeginUpdate() => updates++;
        public void EndUpdate() { if (updates > 0 && --updates == 0) RefreshDataSource(); }
        internal bool IsUpdating => updates > 0;
        public void RefreshDataSource() => MainView?.SetData(dataSource);
        public void ForceInitialize() { var v = MainView; }
        /// <summary>
        /// BeginInit and EndInit do nothing in this stub. In DevExpress they bracket designer
        /// initialization, and the grid defers layout and data loading until EndInit.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class ViewRepositoryCollection : List<BaseView>
    {
        public void AddRange(BaseView[] views) => base.AddRange(views);
    }
}
