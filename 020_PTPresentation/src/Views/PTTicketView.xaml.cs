/*
 * Code-behind for the order ticket view that turns keyboard shortcuts and routed order commands
 * into calls on DataContextMethodViewActionBinder objects, choosing the binder from the command
 * and the ticket's selected tab. The constructor registers the gestures and command bindings,
 * creates one binder per action, and hooks two SelectionChanged triggers. DataContextChanged keeps
 * a typed TicketViewModel reference that both command handlers consult. CanExecuteCustomCommand
 * gates the commands, ExecutedCustomCommand dispatches them, and the scroll handler copies the
 * scroll extent height into the view model.
 */
using PTPresentation.Commands;
using PTPresentation.Util;
using PTPresentation.ViewModels;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace PTPresentation.Views
{
    /// <summary>
    /// Interaction logic for PTTicketView.xaml
    /// </summary>
    public partial class PTTicketView : UserControl
    {
        /// <summary>
        /// One binder per order action; each is attached to this view and named in the constructor,
        /// and fired only from ExecutedCustomCommand.
        /// </summary>
        private DataContextMethodViewActionBinder cashSellButtonClickBinder;

        private DataContextMethodViewActionBinder cashBuyButtonClickBinder;

        private DataContextMethodViewActionBinder optionsSellButtonClickBinder;

        private DataContextMethodViewActionBinder optionsBuyButtonClickBinder;

        private DataContextMethodViewActionBinder multilegSellButtonClickBinder;

        private DataContextMethodViewActionBinder multilegBuyButtonClickBinder;

        private DataContextMethodViewActionBinder multilegDepthSellClickBinder;

        private DataContextMethodViewActionBinder multilegDepthBuyClickBinder;

        private DataContextMethodViewActionBinder multilegDepthBuySellClickBinder;

        private DataContextMethodViewActionBinder strategyChangedBinder;

        private DataContextMethodViewActionBinder orderTicketChangedBinder;

        private DataContextMethodViewActionBinder dealableRequestChangedBinder;

        private DataContextMethodViewActionBinder priceInTypeChangedBinder;

        /// <summary>
        /// Typed copy of the DataContext kept by PTTicketView_DataContextChanged; null whenever the
        /// DataContext is not a TicketViewModel, which turns off the tab-based branches in the
        /// command handlers.
        /// </summary>
        private TicketViewModel dataContext;

        public PTTicketView()
        {
            InitializeComponent();
            // Keeps the dataContext field in step with each later DataContext change; until the
            // first change it stays null.
            DataContextChanged += PTTicketView_DataContextChanged;

            // XAML-less shortcut key definitions..
            KeyGesture sellKeyGestureShiftS = new KeyGesture(Key.S, ModifierKeys.Control);
            // Ctrl+S raises Sell and Ctrl+B raises Buy, whatever the variable names say.
            OrderCommands.Sell.InputGestures.Add(sellKeyGestureShiftS);

            KeyGesture buySKeyGestureShiftS = new KeyGesture(Key.B, ModifierKeys.Control);
            OrderCommands.Buy.InputGestures.Add(buySKeyGestureShiftS);

            // All nine command bindings share ExecutedCustomCommand and CanExecuteCustomCommand,
            // so a new order command needs both a binding here and a branch in the dispatch below;
            // without the binding the handlers never see it.
            this.CommandBindings.Add(new CommandBinding(OrderCommands.Sell, ExecutedCustomCommand, CanExecuteCustomCommand));

            this.CommandBindings.Add(new CommandBinding(OrderCommands.StrategyChanged, ExecutedCustomCommand, CanExecuteCustomCommand));
            this.CommandBindings.Add(new CommandBinding(OrderCommands.OrderTicketChanged, ExecutedCustomCommand, CanExecuteCustomCommand));
            this.CommandBindings.Add(new CommandBinding(OrderCommands.DealableRequestChanged, ExecutedCustomCommand, CanExecuteCustomCommand));
            this.CommandBindings.Add(new CommandBinding(OrderCommands.PriceInTypeChanged, ExecutedCustomCommand, CanExecuteCustomCommand));

            this.CommandBindings.Add(new CommandBinding(OrderCommands.Buy, ExecutedCustomCommand, CanExecuteCustomCommand));
            this.CommandBindings.Add(new CommandBinding(OrderCommands.DepthBuy, ExecutedCustomCommand, CanExecuteCustomCommand));
            this.CommandBindings.Add(new CommandBinding(OrderCommands.DepthSell, ExecutedCustomCommand, CanExecuteCustomCommand));
            this.CommandBindings.Add(new CommandBinding(OrderCommands.DepthBuySell, ExecutedCustomCommand, CanExecuteCustomCommand));

            // Each binder is attached to this view and given a MethodName; the field keeps it so
            // ExecutedCustomCommand can call InvokeMethod on it later.
            strategyChangedBinder = new DataContextMethodViewActionBinder();
            strategyChangedBinder.Attach(this);
            strategyChangedBinder.MethodName = "OnStrategyChanged";

            orderTicketChangedBinder = new DataContextMethodViewActionBinder();
            orderTicketChangedBinder.Attach(this);
            orderTicketChangedBinder.MethodName = "OnOrderTicketChanged";

            dealableRequestChangedBinder = new DataContextMethodViewActionBinder();
            dealableRequestChangedBinder.Attach(this);
            dealableRequestChangedBinder.MethodName = "OnDealableRequestChanged";

            priceInTypeChangedBinder = new DataContextMethodViewActionBinder();
            priceInTypeChangedBinder.Attach(this);
            priceInTypeChangedBinder.MethodName = "OnPriceInTypeChanged";

            cashSellButtonClickBinder = new DataContextMethodViewActionBinder();
            cashSellButtonClickBinder.Attach(this);
            cashSellButtonClickBinder.MethodName = "OnCashSellButtonClicked";

            cashBuyButtonClickBinder = new DataContextMethodViewActionBinder();
            cashBuyButtonClickBinder.Attach(this);
            cashBuyButtonClickBinder.MethodName = "OnCashBuyButtonClicked";

            optionsSellButtonClickBinder = new DataContextMethodViewActionBinder();
            optionsSellButtonClickBinder.Attach(this);
            optionsSellButtonClickBinder.MethodName = "OnOptionsSellButtonClicked";

            optionsBuyButtonClickBinder = new DataContextMethodViewActionBinder();
            optionsBuyButtonClickBinder.Attach(this);
            optionsBuyButtonClickBinder.MethodName = "OnOptionsBuyButtonClicked";

            multilegSellButtonClickBinder = new DataContextMethodViewActionBinder();
            multilegSellButtonClickBinder.Attach(this);
            multilegSellButtonClickBinder.MethodName = "OnMultilegSellButtonClicked";

            multilegBuyButtonClickBinder = new DataContextMethodViewActionBinder();
            multilegBuyButtonClickBinder.Attach(this);
            multilegBuyButtonClickBinder.MethodName = "OnMultilegBuyButtonClicked";

            multilegDepthBuyClickBinder = new DataContextMethodViewActionBinder();
            multilegDepthBuyClickBinder.Attach(this);
            multilegDepthBuyClickBinder.MethodName = "OnMultilegDepthBuyClicked";

            multilegDepthSellClickBinder = new DataContextMethodViewActionBinder();
            multilegDepthSellClickBinder.Attach(this);
            multilegDepthSellClickBinder.MethodName = "OnMultilegDepthSellClicked";

            multilegDepthBuySellClickBinder = new DataContextMethodViewActionBinder();
            multilegDepthBuySellClickBinder.Attach(this);
            multilegDepthBuySellClickBinder.MethodName = "OnMultilegDepthBuySellClicked";

            // These two binders are not stored in fields: the Interactivity EventTrigger runs its
            // actions whenever CashOptionsTabControl or ProductComboBox raises SelectionChanged,
            // with no command involved.
            System.Windows.Interactivity.EventTrigger tabChangedTrigger =
                new System.Windows.Interactivity.EventTrigger("SelectionChanged");
            tabChangedTrigger.Actions.Add(new DataContextMethodViewActionBinder() { MethodName = "OnTabSelectionChanged" });
            System.Windows.Interactivity.Interaction.GetTriggers(CashOptionsTabControl).Add(tabChangedTrigger);

            System.Windows.Interactivity.EventTrigger productChangedTrigger =
                new System.Windows.Interactivity.EventTrigger("SelectionChanged");
            productChangedTrigger.Actions.Add(new DataContextMethodViewActionBinder() { MethodName = "OnProductSelectionChanged" });
            System.Windows.Interactivity.Interaction.GetTriggers(ProductComboBox).Add(productChangedTrigger);
        }

        void PTTicketView_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // The as cast leaves null for any DataContext that is not a TicketViewModel, including
            // a cleared one.
            dataContext = e.NewValue as TicketViewModel;
        }

        public void ExecutedCustomCommand(object sender, ExecutedRoutedEventArgs e)
        {
            // A null argument is ignored and not marked handled.
            if (e != null)
            {
                // Buy and Sell pick a binder from the selected tab: Cash and Option have their
                // own, and any other tab falls to the multileg binder. For example, Ctrl+B with
                // the Option tab selected runs optionsBuyButtonClickBinder. With dataContext null,
                // Buy, Sell and the depth commands match no branch and nothing runs.
                if (e.Command == OrderCommands.Buy && dataContext != null)
                {
                    if (dataContext.SelectedTab == TicketViewModel.Tabs.Cash)
                    {
                        cashBuyButtonClickBinder.InvokeMethod();
                    }
                    else if (dataContext.SelectedTab == TicketViewModel.Tabs.Option)
                    {
                        optionsBuyButtonClickBinder.InvokeMethod();
                    }
                    else
                    {
                        multilegBuyButtonClickBinder.InvokeMethod();
                    }
                }
                else if (e.Command == OrderCommands.Sell && dataContext != null)
                {
                    if (dataContext.SelectedTab == TicketViewModel.Tabs.Cash)
                    {
                        cashSellButtonClickBinder.InvokeMethod();
                    }
                    else if (dataContext.SelectedTab == TicketViewModel.Tabs.Option)
                    {
                        optionsSellButtonClickBinder.InvokeMethod();
                    }
                    else
                    {
                        multilegSellButtonClickBinder.InvokeMethod();
                    }
                }
                else if (e.Command == OrderCommands.DepthBuy && dataContext != null)
                {
                    // Depth commands act only on the MultiLeg tab; on any other tab they do
                    // nothing but are still marked handled.
                    if (dataContext.SelectedTab == TicketViewModel.Tabs.MultiLeg)
                    {
                        multilegDepthBuyClickBinder.InvokeMethod();
                    }
                }
                else if (e.Command == OrderCommands.DepthSell && dataContext != null)
                {
                    if (dataContext.SelectedTab == TicketViewModel.Tabs.MultiLeg)
                    {
                        multilegDepthSellClickBinder.InvokeMethod();
                    }
                }
                else if (e.Command == OrderCommands.DepthBuySell && dataContext != null)
                {
                    if (dataContext.SelectedTab == TicketViewModel.Tabs.MultiLeg)
                    {
                        multilegDepthBuySellClickBinder.InvokeMethod();
                    }
                }
                else if (e.Command == OrderCommands.StrategyChanged)
                {
                    // The four change commands run whether or not a TicketViewModel is present.
                    strategyChangedBinder.InvokeMethod();
                }
                else if (e.Command == OrderCommands.OrderTicketChanged)
                {
                    orderTicketChangedBinder.InvokeMethod();
                }
                else if (e.Command == OrderCommands.DealableRequestChanged)
                {
                    dealableRequestChangedBinder.InvokeMethod();
                }
                else if (e.Command == OrderCommands.PriceInTypeChanged)
                {
                    priceInTypeChangedBinder.InvokeMethod();
                }

                // Set for every command reaching here, including ones that ran nothing, so the
                // routed command stops at this view.
                e.Handled = true;
            }
        }

        /// <summary>
        /// Decides in order: a source that is not a Control disables the command; with no
        /// TicketViewModel, or on any tab but MultiLeg, it is enabled; on MultiLeg a bool
        /// CommandParameter decides, and any other or missing parameter leaves it enabled.
        /// </summary>
        public void CanExecuteCustomCommand(object sender, CanExecuteRoutedEventArgs e)
        {
            var originalElement = e.OriginalSource as Control;

            if (originalElement == null)
            {
                // A command whose OriginalSource is null or not a Control is disabled even when
                // the view model would allow it.
                e.CanExecute = false;
                return;
            }

            if (dataContext == null)
            {
                e.CanExecute = true;
                return;
            }

            // must block hotkeys when on the Multileg tab
            if (dataContext.SelectedTab != TicketViewModel.Tabs.MultiLeg)
            {
                e.CanExecute = true;
                return;
            }

            if (e.Parameter != null)
            {
                // For example, on the MultiLeg tab a source passing CommandParameter false
                // disables the command, while true or a null parameter leaves it enabled.
                if (e.Parameter is bool)
                {
                    e.CanExecute = (bool)e.Parameter;
                    return;
                }
            }

            e.CanExecute = true;
            return;
        }

        /// <summary>
        /// Copies the content's full scroll height into ScrollExtentHeight on each scroll change
        /// when a TicketViewModel is present; setting Handled stops the bubbling ScrollChanged
        /// event from reaching outer listeners.
        /// </summary>
        private void MainScrollViewer_ScrollChanged(object sender, ScrollChangedEventArgs e)
        {
            if (dataContext != null)
            {
                dataContext.ScrollExtentHeight = e.ExtentHeight;
            }
            e.Handled = true;
        }
    }
}
