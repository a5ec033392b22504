/*
 * Holds the shared state of an order ticket tab: lot sizes, order type and time-in-force lists,
 * the requested price and contingent stop and limit spinners, buy/sell button state, and ask/bid
 * cost and margin text. Each property goes through the inherited GetValue and SetValue using a
 * string literal key, so a property's getter and setter must use the same literal. Each list is
 * paired with an integer selected index, and the Selected... properties combine the two through
 * GetItemByIndex on every read, returning null when there is no valid selection. The On... methods
 * only re-raise user actions as events. OrderTicketOptionsTabViewModel builds on this class.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using BridgeTraderInterfaces;
using Models;

namespace PTPresentation.ViewModels
{
    public class OrderTicketTabViewModel : ViewModel
    {
        /// <summary>
        /// All five selected indexes start at -1, so every Selected... property returns null until
        /// a caller sets an index inside a loaded collection. No collection is assigned here, and
        /// GetItemByIndex returns null for a null collection, so reading a Selected... property
        /// before loading does not throw.
        /// </summary>
        public OrderTicketTabViewModel()
        {
            // LotSize starts at 1 with LotSizeMax at 100. Nothing in this class keeps LotSize
            // within LotSizeMax when either value changes later.
            LotSize = 1;
            LotSizeMax = 100;
            IsLotSizeControlEnabled = true;

            // The button and commission texts start as empty strings rather than being left
            // unassigned.
            SellButtonText = string.Empty;
            BuyButtonText = string.Empty;
            SellCommission = string.Empty;
            BuyCommission = string.Empty;
            IsOrderTypeExtComboBoxEnabled = true;
            IsBuyButtonEnabled = true;

            IsSellButtonEnabled = true;
            IsContingentStopChecked = false;
            IsContingentLimitChecked = false;
            OrderTypeSelectedIndex = -1;
            OrderTypeExtSelectedIndex = -1;
            LotSizesSelectedIndex = -1;
            ContingentStopExtSelectedIndex = -1;
            ContingentLimitExtSelectedIndex = -1;
            // The contingent section starts collapsed but visible, with both contingent checkboxes
            // unchecked.
            IsContingentExpanderExpanded = false;
            IsRequestedPriceControlEnabled = true;
            // The price, stop and limit spinners each get a step of 1, a range of 0 to MAX_VALUE
            // and 0 decimal places. Only their starting values differ: 1, 2 and 3.
            RequestedPrice = 1.0M;
            RequestedPriceIncrement = 1.0M;
            RequestedPriceMaximum = MAX_VALUE;
            RequestedPriceMinimum = 0;
            RequestedPriceDecimalPlaces = 0;
            RequestedContingentStop = 2.0M;
            RequestedContingentStopIncrement = 1.0M;
            RequestedContingentStopMaximum = MAX_VALUE;
            RequestedContingentStopMinimum = 0;
            RequestedContingentStopDecimalPlaces = 0;
            RequestedContingentLimit = 3.0M;
            RequestedContingentLimitIncrement = 1.0M;
            RequestedContingentLimitMaximum = MAX_VALUE;
            RequestedContingentLimitMinimum = 0;
            RequestedContingentLimitDecimalPlaces = 0;
            IsContingentExpanderVisible = true;
        }

        /// <summary>
        /// This is the shared upper bound of two billion for the three spinners here and for the
        /// strike spinner in the options subclass. It is protected so subclasses can use the same
        /// limit.
        /// </summary>
        protected const decimal MAX_VALUE = 2000000000;

        /// <summary>
        /// This event and the others below are raised only by their matching On... method, always
        /// with empty arguments. Handlers therefore read the current values from the properties.
        /// </summary>
        public event EventHandler OrderTypeSelectionChanged;

        public event EventHandler LotSizeSelectionChanged;

        public event EventHandler OrderTypeExtSelectionChanged;

        public event EventHandler RequestedPriceChanged;

        public event EventHandler RequestedContingentStopChanged;

        public event EventHandler RequestedContingentLimitChanged;

        public event EventHandler ContingentExpanderExpanded;

        public event EventHandler ContingentExpanderCollapsed;

        /// <summary>
        /// Raises the event with this instance as sender. If nothing is subscribed, the
        /// null-conditional call does nothing. No property is read or changed.
        /// </summary>
        public void OnRequestedPriceChanged()
        {
            RequestedPriceChanged?.Invoke(this, new EventArgs());
        }

        public void OnRequestedContingentStopChanged()
        {
            RequestedContingentStopChanged?.Invoke(this, new EventArgs());
        }

        public void OnRequestedContingentLimitChanged()
        {
            RequestedContingentLimitChanged?.Invoke(this, new EventArgs());
        }

        public void OnOrderTypeSelectionChanged()
        {
            OrderTypeSelectionChanged?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// Note the name mismatch: this method raises LotSizeSelectionChanged.
        /// </summary>
        public void OnLotSizeChanged()
        {
            LotSizeSelectionChanged?.Invoke(this, new EventArgs());
        }

        public void OnOrderTypeExtSelectionChanged()
        {
            OrderTypeExtSelectionChanged?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// Neither this method nor OnContingentExpanderCollapsed sets IsContingentExpanderExpanded,
        /// so that property must be updated separately to stay in step.
        /// </summary>
        public void OnContingentExpanderExpanded()
        {
            ContingentExpanderExpanded?.Invoke(this, new EventArgs());
        }

        public void OnContingentExpanderCollapsed()
        {
            ContingentExpanderCollapsed?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// Copies the items, in order, into a new ObservableCollection and assigns it in one step,
        /// leaving the old collection object unchanged. LotSizesSelectedIndex is not reset, so it
        /// may point at a different item or past the end of the new list. A null list throws
        /// NullReferenceException at the foreach.
        /// </summary>
        public void UpdateLotSizesCollection(List<PTListItem<long>> lotSizesList)
        {
            ObservableCollection<PTListItem<long>> tmp = new ObservableCollection<PTListItem<long>>();
            foreach (PTListItem<long> lotSize in lotSizesList)
            {
                tmp.Add(lotSize);
            }

            LotSizesCollection = tmp;
        }

        /// <summary>
        /// The &amp;&amp; chain checks for null first, so Count is never read on a null collection.
        /// Only indexes from 0 to Count-1 return an item. For example, with two items, indexes 0
        /// and 1 return items, while index 2 and index -1 return null instead of throwing. It is
        /// static and protected so that subclasses reuse it for their own lists.
        /// </summary>
        protected static PTListItem<T> GetItemByIndex<T>(ObservableCollection<PTListItem<T>> obsCollection, int index)
        {
            if (obsCollection != null && obsCollection.Count > index && index > -1)
            {
                return obsCollection[index];
            }

            return null;
        }

        /// <summary>
        /// This and the other text properties here are stored as given. This class computes none of
        /// the quantities, prices, costs or margins they show.
        /// </summary>
        public string TotalQuantity
        {
            get { return (string)GetValue("TotalQuantity"); }
            set { SetValue("TotalQuantity", value); }
        }
        
        public ObservableCollection<PTListItem<long>> LotSizesCollection
        {
            get { return (ObservableCollection<PTListItem<long>>)GetValue("LotSizesCollection"); }
            set { SetValue("LotSizesCollection", value); }
        }

        /// <summary>
        /// This index is independent of LotSize. Selecting an item in LotSizesCollection does not
        /// change LotSize anywhere in this class.
        /// </summary>
        public int LotSizesSelectedIndex
        {
            get { return (int)GetValue("LotSizesSelectedIndex"); }
            set { SetValue("LotSizesSelectedIndex", value); }
        }
        
        public string AskTotalQtyCurrency
        {
            get { return (string)GetValue("AskTotalQtyCurrency"); }
            set { SetValue("AskTotalQtyCurrency", value); }
        }
        
        public string BidTotalQtyCurrency
        {
            get { return (string)GetValue("BidTotalQtyCurrency"); }
            set { SetValue("BidTotalQtyCurrency", value); }
        }

        public string For
        {
            get { return (string)GetValue("For"); }
            set { SetValue("For", value); }
        }
		
		    public string SideText
        {
            get { return (string)GetValue("SideText"); }
            set { SetValue("SideText", value); }
        }
        
        /// <summary>
        /// This indexes OrderTypesCollection, while OrderTypeExtSelectedIndex indexes
        /// OrderTypeExtCollection. The two selections are kept separately.
        /// </summary>
        public int OrderTypeSelectedIndex
        {
            get { return (int)GetValue("OrderTypeSelectedIndex"); }
            set { SetValue("OrderTypeSelectedIndex", value); }
        }

        public int OrderTypeExtSelectedIndex
        {
            get { return (int)GetValue("OrderTypeExtSelectedIndex"); }
            set { SetValue("OrderTypeExtSelectedIndex", value); }
        }
        
        public string SellButtonText
        {
            get { return (string)GetValue("SellButtonText"); }
            set { SetValue("SellButtonText", value); }
        }

        public string BuyButtonText
        {
            get { return (string)GetValue("BuyButtonText"); }
            set { SetValue("BuyButtonText", value); }
        }
        
        public string SellPrice
        {
            get { return (string)GetValue("SellPrice"); }
            set { SetValue("SellPrice", value); }
        }

        public string BuyPrice
        {
            get { return (string)GetValue("BuyPrice"); }
            set { SetValue("BuyPrice", value); }
        }
        
        public bool IsLotSizeControlEnabled
        {
            get { return (bool)GetValue("IsLotSizeControlEnabled"); }
            set { SetValue("IsLotSizeControlEnabled", value); }
        }
        
        /// <summary>
        /// The order type list and the three time-in-force lists can be replaced only through their
        /// setters. Unlike the lot sizes, they have no Update... copy method here.
        /// </summary>
        public ObservableCollection<PTListItem<BridgeTraderOrderType>> OrderTypesCollection
        {
            get { return (ObservableCollection<PTListItem<BridgeTraderOrderType>>)GetValue("OrderTypesCollection"); }
            set { SetValue("OrderTypesCollection", value); }
        }

        public ObservableCollection<PTListItem<BridgeTraderTimeInForce>> OrderTypeExtCollection
        {
            get { return (ObservableCollection<PTListItem<BridgeTraderTimeInForce>>)GetValue("OrderTypeExtCollection"); }
            set { SetValue("OrderTypeExtCollection", value); }
        }

        /// <summary>
        /// This list and ContingentLimitExtCollection share an element type with
        /// OrderTypeExtCollection but are separate collections with separate indexes. Selecting in
        /// one does not move the others.
        /// </summary>
        public ObservableCollection<PTListItem<BridgeTraderTimeInForce>> ContingentStopExtCollection
        {
            get { return (ObservableCollection<PTListItem<BridgeTraderTimeInForce>>)GetValue("ContingentStopExtCollection"); }
            set { SetValue("ContingentStopExtCollection", value); }
        }

        public ObservableCollection<PTListItem<BridgeTraderTimeInForce>> ContingentLimitExtCollection
        {
            get { return (ObservableCollection<PTListItem<BridgeTraderTimeInForce>>)GetValue("ContingentLimitExtCollection"); }
            set { SetValue("ContingentLimitExtCollection", value); }
        }

        public bool IsBuyButtonEnabled
        {
            get { return (bool)GetValue("IsBuyButtonEnabled"); }
            set { SetValue("IsBuyButtonEnabled", value); }
        }

        public bool IsSellButtonEnabled
        {
            get { return (bool)GetValue("IsSellButtonEnabled"); }
            set { SetValue("IsSellButtonEnabled", value); }
        }

        public int ContingentStopExtSelectedIndex
        {
            get { return (int)GetValue("ContingentStopExtSelectedIndex"); }
            set { SetValue("ContingentStopExtSelectedIndex", value); }
        }

        public int ContingentLimitExtSelectedIndex
        {
            get { return (int)GetValue("ContingentLimitExtSelectedIndex"); }
            set { SetValue("ContingentLimitExtSelectedIndex", value); }
        }

        /// <summary>
        /// The two contingent checkboxes are independent of each other and of the expander state.
        /// Nothing here links them.
        /// </summary>
        public bool IsContingentStopChecked
        {
            get { return (bool)GetValue("IsContingentStopChecked"); }
            set { SetValue("IsContingentStopChecked", value); }
        }

        public bool IsContingentLimitChecked
        {
            get { return (bool)GetValue("IsContingentLimitChecked"); }
            set { SetValue("IsContingentLimitChecked", value); }
        }

        public bool IsRequestedPriceControlEnabled
        {
            get { return (bool)GetValue("IsRequestedPriceControlEnabled"); }
            set { SetValue("IsRequestedPriceControlEnabled", value); }
        }

        /// <summary>
        /// RequestedPrice is not clamped to its minimum and maximum or rounded to
        /// RequestedPriceDecimalPlaces. The bounds, increment and decimal places are only stored
        /// beside it.
        /// </summary>
        public decimal RequestedPrice
        {
            get { return (decimal)GetValue("RequestedPrice"); }
            set { SetValue("RequestedPrice", value); }
        }

        public decimal RequestedPriceMaximum
        {
            get { return (decimal)GetValue("RequestedPriceMaximum"); }
            set { SetValue("RequestedPriceMaximum", value); }
        }

        public decimal RequestedPriceMinimum
        {
            get { return (decimal)GetValue("RequestedPriceMinimum"); }
            set { SetValue("RequestedPriceMinimum", value); }
        }

        public decimal RequestedPriceIncrement
        {
            get { return (decimal)GetValue("RequestedPriceIncrement"); }
            set { SetValue("RequestedPriceIncrement", value); }
        }

        public int RequestedPriceDecimalPlaces
        {
            get { return (int)GetValue("RequestedPriceDecimalPlaces"); }
            set { SetValue("RequestedPriceDecimalPlaces", value); }
        }

        /// <summary>
        /// The contingent stop and contingent limit each repeat the same five-property group as the
        /// requested price, each with its own change event.
        /// </summary>
        public decimal RequestedContingentStop
        {
            get { return (decimal)GetValue("RequestedContingentStop"); }
            set { SetValue("RequestedContingentStop", value); }
        }

        public decimal RequestedContingentStopMaximum
        {
            get { return (decimal)GetValue("RequestedContingentStopMaximum"); }
            set { SetValue("RequestedContingentStopMaximum", value); }
        }

        public decimal RequestedContingentStopMinimum
        {
            get { return (decimal)GetValue("RequestedContingentStopMinimum"); }
            set { SetValue("RequestedContingentStopMinimum", value); }
        }

        public decimal RequestedContingentStopIncrement
        {
            get { return (decimal)GetValue("RequestedContingentStopIncrement"); }
            set { SetValue("RequestedContingentStopIncrement", value); }
        }

        public int RequestedContingentStopDecimalPlaces
        {
            get { return (int)GetValue("RequestedContingentStopDecimalPlaces"); }
            set { SetValue("RequestedContingentStopDecimalPlaces", value); }
        }

        public decimal RequestedContingentLimit
        {
            get { return (decimal)GetValue("RequestedContingentLimit"); }
            set { SetValue("RequestedContingentLimit", value); }
        }

        public decimal RequestedContingentLimitMaximum
        {
            get { return (decimal)GetValue("RequestedContingentLimitMaximum"); }
            set { SetValue("RequestedContingentLimitMaximum", value); }
        }

        public decimal RequestedContingentLimitMinimum
        {
            get { return (decimal)GetValue("RequestedContingentLimitMinimum"); }
            set { SetValue("RequestedContingentLimitMinimum", value); }
        }

        public decimal RequestedContingentLimitIncrement
        {
            get { return (decimal)GetValue("RequestedContingentLimitIncrement"); }
            set { SetValue("RequestedContingentLimitIncrement", value); }
        }

        public int RequestedContingentLimitDecimalPlaces
        {
            get { return (int)GetValue("RequestedContingentLimitDecimalPlaces"); }
            set { SetValue("RequestedContingentLimitDecimalPlaces", value); }
        }

        public bool IsOrderTypeExtComboBoxEnabled
        {
            get { return (bool)GetValue("IsOrderTypeExtComboBoxEnabled"); }
            set { SetValue("IsOrderTypeExtComboBoxEnabled", value); }
        }
        
        public string SellCommission
        {
            get { return (string)GetValue("SellCommission"); }
            set { SetValue("SellCommission", value); }
        }

        public string BuyCommission
        {
            get { return (string)GetValue("BuyCommission"); }
            set { SetValue("BuyCommission", value); }
        }

        /// <summary>
        /// Recomputed from OrderTypesCollection and OrderTypeSelectedIndex on every read. Changing
        /// either one changes the result, and this property has no setter of its own.
        /// </summary>
        public PTListItem<BridgeTraderOrderType> SelectedOrderType
        {
            get
            {
                return GetItemByIndex<BridgeTraderOrderType>(OrderTypesCollection, OrderTypeSelectedIndex);
            }
        }

        public PTListItem<long> SelectedLotSizeItem
        {
            get
            {
                return GetItemByIndex<long>(LotSizesCollection, LotSizesSelectedIndex);
            }
        }

        public PTListItem<BridgeTraderTimeInForce> SelectedContingentStopExt
        {
            get
            {
                return GetItemByIndex<BridgeTraderTimeInForce>(ContingentStopExtCollection, ContingentStopExtSelectedIndex);
            }
        }

        public PTListItem<BridgeTraderTimeInForce> SelectedOrderTypeExt
        {
            get
            {
                return GetItemByIndex<BridgeTraderTimeInForce>(OrderTypeExtCollection, OrderTypeExtSelectedIndex);
            }
        }

        public PTListItem<BridgeTraderTimeInForce> SelectedContingentLimitExt
        {
            get
            {
                return GetItemByIndex<BridgeTraderTimeInForce>(ContingentLimitExtCollection, ContingentLimitExtSelectedIndex);
            }
        }

        /// <summary>
        /// LotSize is a long value kept separately from LotSizesCollection and
        /// LotSizesSelectedIndex.
        /// </summary>
        public long LotSize
        {
            get { return (long)GetValue("LotSize"); }
            set { SetValue("LotSize", value); }
        }

        public long LotSizeMax
        {
            get { return (long)GetValue("LotSizeMax"); }
            set { SetValue("LotSizeMax", value); }
        }

        public string AskTotalCostCurrency
        {
            get { return (string)GetValue("AskTotalCostCurrency"); }
            set { SetValue("AskTotalCostCurrency", value); }
        }
        
        public string BidTotalCostCurrency
        {
            get { return (string)GetValue("BidTotalCostCurrency"); }
            set { SetValue("BidTotalCostCurrency", value); }
        }

        public bool IsContingentExpanderVisible
        {
            get { return (bool)GetValue("IsContingentExpanderVisible"); }
            set { SetValue("IsContingentExpanderVisible", value); }
        }

        public string OrderTypeExtToolTipText
        {
            get { return (string)GetValue("OrderTypeExtToolTipText"); }
            set { SetValue("OrderTypeExtToolTipText", value); }
        }
        
        /// <summary>
        /// This quote is held in its own slot. The options subclass stores its option quote under a
        /// different key, so setting one does not affect the other.
        /// </summary>
        public IQuote Quote
        {
            get { return (IQuote)GetValue("Quote"); }
            set { SetValue("Quote", value); }
        }

        public bool IsContingentExpanderExpanded
        {
            get { return (bool)GetValue("IsContingentExpanderExpanded"); }
            set { SetValue("IsContingentExpanderExpanded", value); }
        }

        /// <summary>
        /// Each cost and margin figure has an Ask and a Bid variant, both held as preformatted
        /// strings set by callers.
        /// </summary>
        public string AskCost
        {
            get { return (string)GetValue("AskCost"); }
            set { SetValue("AskCost", value); }
        }

        public string BidCost
        {
            get { return (string)GetValue("BidCost"); }
            set { SetValue("BidCost", value); }
        }

        public string AskCommissionsAndFees
        {
            get { return (string)GetValue("AskCommissionsAndFees"); }
            set { SetValue("AskCommissionsAndFees", value); }
        }

        public string BidCommissionsAndFees
        {
            get { return (string)GetValue("BidCommissionsAndFees"); }
            set { SetValue("BidCommissionsAndFees", value); }
        }

        public string AskTotalCost
        {
            get { return (string)GetValue("AskTotalCost"); }
            set { SetValue("AskTotalCost", value); }
        }

        public string BidTotalCost
        {
            get { return (string)GetValue("BidTotalCost"); }
            set { SetValue("BidTotalCost", value); }
        }

        public string AskResultingCashBalance
        {
            get { return (string)GetValue("AskResultingCashBalance"); }
            set { SetValue("AskResultingCashBalance", value); }
        }

        public string BidResultingCashBalance
        {
            get { return (string)GetValue("BidResultingCashBalance"); }
            set { SetValue("BidResultingCashBalance", value); }
        }

        public string AskAdditionalMarginRequired
        {
            get { return (string)GetValue("AskAdditionalMarginRequired"); }
            set { SetValue("AskAdditionalMarginRequired", value); }
        }

        public string BidAdditionalMarginRequired
        {
            get { return (string)GetValue("BidAdditionalMarginRequired"); }
            set { SetValue("BidAdditionalMarginRequired", value); }
        }

        public string AskResultingMarginRequired
        {
            get { return (string)GetValue("AskResultingMarginRequired"); }
            set { SetValue("AskResultingMarginRequired", value); }
        }

        public string BidResultingMarginRequired
        {
            get { return (string)GetValue("BidResultingMarginRequired"); }
            set { SetValue("BidResultingMarginRequired", value); }
        }

        public string AskResultingMarginUtilization
        {
            get { return (string)GetValue("AskResultingMarginUtilization"); }
            set { SetValue("AskResultingMarginUtilization", value); }
        }

        public string BidResultingMarginUtilization
        {
            get { return (string)GetValue("BidResultingMarginUtilization"); }
            set { SetValue("BidResultingMarginUtilization", value); }
        }
    }
}
