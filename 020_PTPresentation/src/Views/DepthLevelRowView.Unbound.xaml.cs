/*
 * Code-behind for a depth-level row whose only logic is a button click that passes the row's quote
 * to the enclosing multileg options ticket tab.
 */
using EvtaTro.ProTrader.Model.Interfaces;
using PTPresentation.Controls;
using PTPresentation.Models.Application;
using PTPresentation.Util;
using PTPresentation.ViewModels;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;

namespace PTPresentation.Views
{
    /// <summary>
    /// Interaction logic for DepthLevelRowView.xaml
    /// </summary>
    public partial class DepthLevelRowView : UserControl
    {
        public DepthLevelRowView()
        {
            InitializeComponent();
        }

        private void DepthButtonClick(object sender, RoutedEventArgs e)
        {
            // Hard cast: the row's DataContext has to be a DepthLevelViewModel, or the click
            // throws.
            var vm = (DepthLevelViewModel)DataContext;

            var parentTab = WpfHelper.FindAncestorParent<MultilegOptionsTicketTabItemControl>(this);
            if (parentTab == null)
            {
                // StackFrame(0) yields DepthButtonClick, the method's own name; the click is then
                // dropped.
                ApplicationModel.Logger.WriteToLog(new StackFrame(0).GetMethod().Name + ": Could not find parent tab!", LoggerConstants.LogLevel.Warning);
                return;
            }

            // to uncheck / deselect quote..
            parentTab.SetCurrentQuote(vm.QuoteId, vm.QuoteType);
        }
    }
}
