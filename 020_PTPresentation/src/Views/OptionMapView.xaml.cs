/*
 * Displays option values in a grid whose columns are built in code. Column 0 is kept, and each
 * added column renders an OptionMapCellButton bound to one element of the row's OptionValues. The
 * view tracks the current OptionMapViewModel, passes two of its property changes back into
 * view-model methods, and copies the grid's vertical scroll offset into it. When the grid loads, a
 * text block sized like the header and the first cell is laid above OpenPosCanvas.
 */
using EvtaTro.ProTrader.Model.Interfaces;
using PTPresentation.Controls;
using PTPresentation.Util;
using PTPresentation.ViewModels;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace PTPresentation.Views
{
    /// <summary>
    /// Interaction logic for OptionMapView.xaml
    /// </summary>
    public partial class OptionMapView : UserControl
    {
        #region Private Variables

        OptionMapViewModel dataContext;

        #endregion

        #region Constructors
        public OptionMapView()
        {
            InitializeComponent();
            DataContextChanged += OptionMapView_DataContextChanged;
        }
        #endregion Constructors

        #region private methods
        private void DataGrid_Loaded(object sender, RoutedEventArgs e)
        {
            // The header row and the first data row may not exist yet; either absence falls back
            // to a 1x1 transparent block.
            var header = OptionMapGrid.ChildrenOfType<GridViewHeaderRow>().FirstOrDefault();
            var datarow = OptionMapGrid.ChildrenOfType<GridViewRowItem>().FirstOrDefault();
            var dataCell = datarow?.Cells.FirstOrDefault();

            var tb = new TextBlock
            {
                Background = header == null ? new SolidColorBrush(Colors.Transparent) : header.Background,
                Height = header == null ? 1 : header.ActualHeight,
                HorizontalAlignment = HorizontalAlignment.Left,
                Margin = new Thickness(1, 1, 0, 0),
                VerticalAlignment = VerticalAlignment.Top,
                Width = dataCell == null ? 1 : dataCell.ActualWidth,
            };
            DataGrid.Children.Add(tb);
            // Placing the block one level above OpenPosCanvas lets it cover the canvas at the
            // grid's top-left corner.
            Panel.SetZIndex(tb, Panel.GetZIndex(OpenPosCanvas) + 1);
        }

        private void OptionMapView_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // A context of any other type sets the field to null, so the other handlers return
            // early.
            dataContext = e.NewValue as OptionMapViewModel;

            if (dataContext != null)
            {
                dataContext.PropertyChanged += OptionMapView_PropertyChanged;
            }
        }

        private void OptionMapView_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (dataContext == null)
                return;

            // Property names are compared with nameof, so they stay in step with renames. Any
            // other property is ignored.
            switch (e.PropertyName)
            {
                case nameof(OptionMapViewModel.ProductSelectedIndex):
                    dataContext.OnProductSelectionChanged();
                    break;

                case nameof(OptionMapViewModel.UseMidpointForStrike):
                    dataContext.OnUseMidpointForStrikeChanged();
                    break;


            }

        }

        public void ClearColumns()
        {
            // Column 0 is never removed. Five columns take four removals at index 1 to reach one
            // column; with zero or one column the loop does nothing.
            while (OptionMapGrid.Columns.Count > 1)
            {
                OptionMapGrid.Columns.RemoveAt(1);
            }
        }

        public void AddColumn(int ColumnNumber, string Name)
        {
            GridViewDataColumn dcColumn = new GridViewDataColumn();
            dcColumn.Header = Name;
            dcColumn.UniqueName = Name;

            DataTemplate dTemplate = new DataTemplate();
            FrameworkElementFactory fElement = new FrameworkElementFactory(typeof(OptionMapCellButton));
            // ColumnNumber indexes each row item's OptionValues; 3 gives the path
            // "OptionValues[3]". The cell button's DataContext becomes that element, and the
            // bindings below resolve against it.
            fElement.SetBinding(DataContextProperty, new Binding("OptionValues[" + ColumnNumber + "]"));

            fElement.SetBinding(OptionMapCellButton.MainTextProperty, new Binding("MainText"));

            fElement.SetBinding(OptionMapCellButton.CommandProperty, new Binding("ClickCmd"));
            fElement.SetBinding(QuoteButton.TitleProperty, new Binding("Title"));
            fElement.SetBinding(OptionMapCellButton.L1TextProperty, new Binding("L1Text"));
            fElement.SetBinding(OptionMapCellButton.L2TextProperty, new Binding("L2Text"));
            fElement.SetBinding(OptionMapCellButton.LeftOffsetTextProperty, new Binding("LeftOffsetText"));

            fElement.SetBinding(OptionMapCellButton.WidthProperty, new Binding("Width"));

            dTemplate.VisualTree = fElement;
            // The template is sealed once its visual tree is complete, before it is assigned to
            // the column.
            dTemplate.Seal();
            dcColumn.CellTemplate = dTemplate;

            // Auto-generation is turned off so the grid builds no columns from the item's
            // properties next to the manual ones.
            OptionMapGrid.AutoGenerateColumns = false;
            OptionMapGrid.Columns.Add(dcColumn);
        }
        #endregion

        #region Putain de code pour simuler le scroll de la grille
        private void dtGrid_ScrollChanged(object sender, ScrollChangedEventArgs e)
        {
            if (dataContext == null)
                return;

            // The view model receives the raw offset, for example 120 after scrolling down 120
            // units, so it can mirror the grid's scroll position.
            dataContext.ScrollVerticalOffset = e.VerticalOffset;
        }
        #endregion

        private void OptionsMapButton_MouseEnter(object sender, MouseEventArgs e)
        {
        }

        private void OptionsMapButton_MouseLeave(object sender, MouseEventArgs e)
        {
        }

        public void CanExecuteCustomCommand(object sender, CanExecuteRoutedEventArgs e)
        {
            // Only sources that derive from Control may execute; a TextBlock source, for example,
            // gets false.
            if (e.Source is Control)
            {
                e.CanExecute = true;
            }
            else
            {
                e.CanExecute = false;
            }
        }
    }
}
