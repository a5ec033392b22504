// Stand-in for Telerik UI for WPF's RadGridView, its data column and the row/cell parts 020 looks up in its visual tree.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace Telerik.Windows.Controls
{
    public class GridViewDataColumn
    {
        public object Header { get; set; }
        public string UniqueName { get; set; }
        public DataTemplate CellTemplate { get; set; }
    }

    public class RadGridView : ItemsControl
    {
        public static readonly DependencyProperty AutoGenerateColumnsProperty = DependencyProperty.Register(
            nameof(AutoGenerateColumns), typeof(bool), typeof(RadGridView), new PropertyMetadata(true));

        public bool AutoGenerateColumns
        {
            get => (bool)GetValue(AutoGenerateColumnsProperty);
            set => SetValue(AutoGenerateColumnsProperty, value);
        }

        /// <summary>
        /// Columns are only stored here, and no header row or cells are built from them, unlike
        /// Telerik's grid, which generates them.
        /// </summary>
        public ObservableCollection<GridViewDataColumn> Columns { get; } = new ObservableCollection<GridViewDataColumn>();
    }
}

namespace Telerik.Windows.Controls.GridView
{
    public class GridViewHeaderRow : Control { }

    public class GridViewCellBase : ContentControl { }

    public class GridViewRowItem : Control
    {
        public IList<GridViewCellBase> Cells => this.ChildrenOfType<GridViewCellBase>().ToList();
    }
}
