/*
 * Code-behind for an instrument tree that serves as a drag source and expands or collapses with a
 * filter box. The constructor hands a DragManager the tree and one data provider built from
 * selectedInstruments and IsValidDragLocation. Text typed in the filter box or a click on a filter
 * radio button runs SetTreeViewState again. The Open command is enabled only while the tree has a
 * selected item.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using PTPresentation.Util.DragAndDrop;
using PTPresentation.Util;
using Telerik.Windows.Controls;

namespace PTPresentation.Views
{
    public partial class FinderView : UserControl
    {
        public FinderView()
        {
            InitializeComponent();

            // The cast throws InvalidCastException if the object passed to this function is not a
            // RadTreeView.
            Func<object, Models.Instrument[]> selectedInstrument = o => selectedInstruments((RadTreeView)o);
            var dataProviders = new IDataProvider[] 
            { 
                new ModelDataProvider<ItemsControl, Models.Instrument[]>(selectedInstrument, IsValidDragLocation),
            };

            new DragManager(treeView, dataProviders); 
        }

        /// <summary>
        /// Treats p as relative to the tree's ScrollViewer, maps it into tree coordinates and
        /// accepts it unless it lies past the viewport's right or bottom edge. For example, with a
        /// viewport 200 wide, a point at X 210 is rejected. No lower bound is checked, so negative
        /// coordinates pass.
        /// </summary>
        private bool IsValidDragLocation(Point p)
        {
            ScrollViewer scrollViewer = this.treeView.ScrollViewer;
            Point p2 = scrollViewer.TranslatePoint(p, this.treeView);

            return p2.X <= scrollViewer.ViewportWidth && p2.Y <= scrollViewer.ViewportHeight;
        }

        /// <summary>
        /// Flattens the selection into available instruments. A selected instrument adds itself, a
        /// one-level string grouping adds its children, and a two-level grouping adds the
        /// instruments of each inner grouping. Items of any other type add nothing. No
        /// de-duplication is done, so an instrument selected both directly and through its group
        /// appears twice.
        /// </summary>
        private Models.Instrument[] selectedInstruments(RadTreeView treeView)
        {
            var selectedInstruments = new List<Models.Instrument>();

            foreach (object o in treeView.SelectedItems)
            {
                if (o is Models.Instrument)
                {
                    var instr = o as Models.Instrument;
                    if (instr.IsAvailable)
                    {
                        selectedInstruments.Add(instr);
                    }
                }
                else if (o is Models.Grouping<string,Models.Instrument>)
                {
                    foreach (Models.Instrument instrument in (o as Models.Grouping<string,Models.Instrument>).Children)
                    {
                        if (instrument is Models.Instrument &&
                            ((Models.Instrument)instrument).IsAvailable)
                        {
                            selectedInstruments.Add(instrument as Models.Instrument);
                        }
                    }
                }
                else if (o is Models.Grouping<string, Models.Grouping<string, Models.Instrument>>)
                {
                    foreach(object o2 in (o as Models.Grouping<string, Models.Grouping<string, Models.Instrument>>).Children)
                    {
                        if (o2 is Models.Grouping<string, Models.Instrument>)
                        {
                            foreach(object o3 in (o2 as Models.Grouping<string, Models.Instrument>).Children)
                            {
                                if (o3 is Models.Instrument && ((Models.Instrument)o3).IsAvailable)
                                {
                                    selectedInstruments.Add(o3 as Models.Instrument);
                                }
                            }
                        }                        
                    }                    
                }
            }

            return selectedInstruments.ToArray();
        }

        /// <summary>
        /// Returns a one-element sequence for an instrument and, for a grouping keyed by instrument
        /// type, the instruments read through its default collection view. Anything else gives
        /// null.
        /// </summary>
        private IEnumerable<Models.Instrument> toi (object o)
        {
            if (o is Models.Instrument)
                return new Models.Instrument[] { (Models.Instrument)o };

            if (o is Models.Grouping<Models.InstrumentType, Models.Instrument>)
                return CollectionViewSource.GetDefaultView(o).OfType<Models.Instrument>();

            return null;
        }

        /// <summary>
        /// An empty or whitespace-only filter collapses every node; for example, three spaces trim
        /// to empty. Any other text expands the whole tree.
        /// </summary>
        private void SetTreeViewState()
        {
            if (String.IsNullOrEmpty(FilterText.Text) || FilterText.Text.Trim() == string.Empty)
            {
                treeView.CollapseAll();
                return;
            }
            treeView.ExpandAll();
        }

        private void FilterText_TextChanged(object sender, TextChangedEventArgs e)
        {
            SetTreeViewState();
            // Stops the TextChanged event from routing further up the element tree.
            e.Handled = true;
        }

        private void CommandBinding_OpenExecuted(object sender, ExecutedRoutedEventArgs e)
        {

        }

        private void CommandBinding_OpenCanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = treeView.SelectedItem != null;
        }

        /// <summary>
        /// Ensures the expanded view of the TreeView is updated. Setting IsExpanded=true on parent nodes is not sufficient.
        /// </summary>
        private void OnFilterRadioButtonClick(object sender, ExecutedRoutedEventArgs e)
        {
            SetTreeViewState();
            e.Handled = true;
        }
    }
}
