/*
 * Holds the state of the option map: its rows of cells and three overlay layers for axes, open
 * positions and pending orders. Each overlay layer has three flags: whether it is shown, whether
 * its toggle is visible, and its label. The product selection, scrolling and midpoint setting
 * notify listeners through events. Those events fire only when their On… method is called, not
 * when the matching property is set, so callers must raise them after changing
 * ProductSelectedIndex, ScrollVerticalOffset or UseMidpointForStrike.
 */
using System;
using System.Collections.ObjectModel;
using FxBPricesInterfaces;

namespace PTPresentation.ViewModels
{
    public class OptionMapViewModel : ViewModel
    {
        /// <summary>
        /// The map starts with the first product, vanilla options and empty rows and overlays. All
        /// three overlay layers are off and their toggles hidden, and the midpoint option is on.
        /// </summary>
        public OptionMapViewModel()
        {
            ProductSelectedIndex = 0;
            OptionType = fxbOptionType.fxbVanilla;
            RunRows = new ObservableCollection<OptionMapRowViewModel>();
            Axes = new ObservableCollection<OptionMapOverlayViewModel>();
            OpenPos = new ObservableCollection<OptionMapOverlayViewModel>();
            PendingOrders = new ObservableCollection<OptionMapOverlayViewModel>();
            ShowOpenPositionsText = "Open Pos";
            ShowOpenPositions = false;
            ShowOpenPositionsVisible = false;

            ShowPendingOrdersText = "Pendings";
            ShowPendingOrders = false;
            ShowPendingOrdersVisible = false;

            ShowAxesText = "Axes";
            ShowAxes = false;
            ShowAxesVisible = false;

            UseMidpointForStrikeText = "Use Midpoint";
            UseMidpointForStrike = true;
        }

        public event EventHandler ProductSelectionChanged;

        /// <summary>
        /// Copies the delegate to a local before invoking it with this map as sender and empty
        /// args. Nothing is invoked when no handler is attached.
        /// </summary>
        public void OnProductSelectionChanged()
        {
            var handler = ProductSelectionChanged;
            handler?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// Not raised by the UseMidpointForStrike setter; only OnUseMidpointForStrikeChanged fires
        /// it.
        /// </summary>
        public event EventHandler UseMidpointForStrikeChanged;

        public event EventHandler ScrollChanged;

        /// <summary>
        /// Raised only on an explicit call. Setting ScrollVerticalOffset alone does not notify
        /// subscribers.
        /// </summary>
        public void OnScrollChanged()
        {
            var handler = ScrollChanged;
            handler?.Invoke(this, new EventArgs());
        }


        public double ScrollVerticalOffset
        {
            get { return (double)GetValue(nameof(ScrollVerticalOffset)); }
            set { SetValue(nameof(ScrollVerticalOffset), value); }
        }


        /// <summary>
        /// Setting this index does not raise ProductSelectionChanged; call
        /// OnProductSelectionChanged afterwards to notify subscribers.
        /// </summary>
        public int ProductSelectedIndex
        {
            get { return (int)GetValue(nameof(ProductSelectedIndex)); }
            set { SetValue(nameof(ProductSelectedIndex), value); }
        }

        public fxbOptionType OptionType
        {
            get { return (fxbOptionType)GetValue(nameof(OptionType)); }
            set { SetValue(nameof(OptionType), value); }
        }

        /// <summary>
        /// ShowOpenPositions controls whether the OpenPos overlays are turned on, while
        /// ShowOpenPositionsVisible controls whether the toggle itself is shown. Both start false.
        /// </summary>
        public bool ShowOpenPositions
        {
            get { return (bool)GetValue(nameof(ShowOpenPositions)); }
            set { SetValue(nameof(ShowOpenPositions), value); }
        }

        public bool ShowOpenPositionsVisible
        {
            get { return (bool)GetValue(nameof(ShowOpenPositionsVisible)); }
            set { SetValue(nameof(ShowOpenPositionsVisible), value); }
        }

        public string ShowOpenPositionsText
        {
            get { return (string)GetValue(nameof(ShowOpenPositionsText)); }
            set { SetValue(nameof(ShowOpenPositionsText), value); }
        }

        public bool ShowPendingOrders
        {
            get { return (bool)GetValue(nameof(ShowPendingOrders)); }
            set { SetValue(nameof(ShowPendingOrders), value); }
        }

        public bool ShowPendingOrdersVisible
        {
            get { return (bool)GetValue(nameof(ShowPendingOrdersVisible)); }
            set { SetValue(nameof(ShowPendingOrdersVisible), value); }
        }

        public string ShowPendingOrdersText
        {
            get { return (string)GetValue(nameof(ShowPendingOrdersText)); }
            set { SetValue(nameof(ShowPendingOrdersText), value); }
        }

        public bool ShowAxes
        {
            get { return (bool)GetValue(nameof(ShowAxes)); }
            set { SetValue(nameof(ShowAxes), value); }
        }

        public bool ShowAxesVisible
        {
            get { return (bool)GetValue(nameof(ShowAxesVisible)); }
            set { SetValue(nameof(ShowAxesVisible), value); }
        }

        public string ShowAxesText
        {
            get { return (string)GetValue(nameof(ShowAxesText)); }
            set { SetValue(nameof(ShowAxesText), value); }
        }

        public bool UseMidpointForStrike
        {
            get { return (bool)GetValue(nameof(UseMidpointForStrike)); }
            set { SetValue(nameof(UseMidpointForStrike), value); }
        }

        public string UseMidpointForStrikeText
        {
            get { return (string)GetValue(nameof(UseMidpointForStrikeText)); }
            set { SetValue(nameof(UseMidpointForStrikeText), value); }
        }
    
        public void OnUseMidpointForStrikeChanged()
        {
            var handler = UseMidpointForStrikeChanged;
            handler?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// The three overlay layers are separate collections of the same overlay type, so an
        /// overlay belongs to a layer only by which collection holds it.
        /// </summary>
        public ObservableCollection<OptionMapOverlayViewModel> Axes
        {
            get { return (ObservableCollection<OptionMapOverlayViewModel>)GetValue(nameof(Axes)); }
            set { SetValue(nameof(Axes), value); }
        }

        public ObservableCollection<OptionMapOverlayViewModel> OpenPos
        {
            get { return (ObservableCollection<OptionMapOverlayViewModel>)GetValue(nameof(OpenPos)); }
            set { SetValue(nameof(OpenPos), value); }
        }

        public ObservableCollection<OptionMapOverlayViewModel> PendingOrders
        {
            get { return (ObservableCollection<OptionMapOverlayViewModel>)GetValue(nameof(PendingOrders)); }
            set { SetValue(nameof(PendingOrders), value); }
        }

        /// <summary>
        /// One row view model per map row, each with its own cells. The collection is created in
        /// the constructor, so it is never null unless a caller replaces it.
        /// </summary>
        public ObservableCollection<OptionMapRowViewModel> RunRows
        {
            get { return (ObservableCollection<OptionMapRowViewModel>) GetValue(nameof(RunRows)); }
            set { SetValue(nameof(RunRows), value); }
        }
    }
}
