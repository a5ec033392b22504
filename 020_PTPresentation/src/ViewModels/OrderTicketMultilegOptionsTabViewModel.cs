/*
 * Holds the state of a multileg options order ticket tab, extending the options tab view model
 * with quote identity, delta-hedge settings, per-side totals of pips and greeks, market depth
 * lists, legs and drop-down selections. Nearly every property stores its value through the base
 * class's GetValue/SetValue under a string key equal to the property name. The constructor passes
 * the strike to the base class and then gives the tab its starting values. The selection
 * properties translate between selected indexes and the items held in the bound PTListItem
 * collections. IsDealable and IsIndicative are both written through SetDealable, which keeps them
 * opposite and keeps the request-for-stream button text in step.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Collections.ObjectModel;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;
using Models;
using Models;
using PTPresentation.Util;
using EvtaTro.ProTrader.Model.Interfaces;
using Telerik.Windows.DragDrop;
using Models;
using System.Runtime.InteropServices;
using System.Collections.Concurrent;
using Models;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Adds multileg-specific state to the options tab; behaviour not defined here, such as
    /// GetItemByIndex and the buy and sell button flags, comes from OrderTicketOptionsTabViewModel.
    /// </summary>
    public class OrderTicketMultilegOptionsTabViewModel : OrderTicketOptionsTabViewModel
    {
        #region Fields

        /// <summary>
        /// Backing fields for AskCollection and BidCollection; unlike the other properties these
        /// live in ordinary fields rather than the keyed value store, so writing them does not go
        /// through SetValue.
        /// </summary>
        private CollectionViewSource askDepthCollection;
        private CollectionViewSource bidDepthCollection;

        #endregion
        #region Methods

        /// <summary>
        /// The strike goes to the base constructor unchanged; the body then assigns starting values
        /// so the view reads defined values from the keyed store rather than whatever an unset key
        /// yields.
        /// </summary>
        public OrderTicketMultilegOptionsTabViewModel(decimal initialStrike) : base(initialStrike)
        {
            // An empty Guid together with a null quote type stands for "no current quote".
            CurrentQuoteId = Guid.Empty;
            CurrentQuoteType = null;
            ClientOrdersId = string.Empty;
            ClientOrdersIdGuid = Guid.Empty;
            IsGreeksExpanderVisible = true;
            IsGreeksExpanderExpanded = false;
            // Index 0 selects the first entry of each list once the lists are filled; none of the
            // item collections are assigned here, so the Selected* getters depend on how
            // GetItemByIndex treats a collection that is still missing.
            ExpirationTypeSelectedIndex = 0;
            ExpirationTypeExtToolTipText = string.Empty;
            ExpirationTypeExtSelectedIndex = 0;
            StrategyTypeExtSelectedIndex = 0;
            StrategyTypeSelectedIndex = 0;
            DeltaHedgeTypeExtSelectedIndex = 0;
            DeltaHedgeTypeSelectedIndex = 0;
            PriceInTypeSelectedIndex = 0;

            IsDeltaHedgeEnabled = true;
            // The amount editor starts disabled even though delta hedging is enabled, and manual
            // hedging starts off.
            IsDeltaHedgeAmountNumericUpDownEnabled = false;
            // Ten small steps equal one large step: 10 × 100,000 = 1,000,000.
            DeltaHedgeAmountSmallIncrement = 100000;
            DeltaHedgeAmountLargeIncrement = 1000000;
            DeltaHedgeAmount = 0;
            // Allowed amount range is 0 to 99,999,999; the starting amount of 0 sits at the lower
            // bound.
            DeltaHedgeAmountMaximum = 99999999;
            DeltaHedgeAmountMinimum = 0;
            IsManualDeltaHedge = false;
            DeltaRowTextString = "Delta";
            UseDeltaForStrike = false;

            // Spot quantity and every bid/ask total of pips and greeks start at zero, so the
            // totals display 0 before any leg is priced.
            SpotQuantity = 0;
            TotalBidPips = 0;
            TotalAskPips = 0;
            TotalBidDelta = 0;
            TotalAskDelta = 0;
            TotalBidGamma = 0;
            TotalAskGamma = 0;
            TotalBidPsi = 0;
            TotalAskPsi = 0;
            TotalBidRho = 0;
            TotalAskRho = 0;
            TotalBidTheta = 0;
            TotalAskTheta = 0;
            TotalBidVega = 0;
            TotalAskVega = 0;
            LastLegChanged = 0;

            // Going through the IsVWAP setter rather than SetValue also sets IsVWAPText to the
            // "off" string.
            IsVWAP = false;

            // Multileg, RFS and the multileg-or-forward option start enabled; spot-or-forward,
            // forward-only and the depth panel start off, and no quote request is active.
            IsMultilegEnabled = true;
            IsDepthShown = false;
            IsMultilegOrForwardEnabled = true;
            IsSpotOrForwardEnabled = false;
            IsForwardEnabled = false;
            IsRFSEnabled = true;
            QuoteRequestActive = false;

            // Called rather than assigning IsDealable or IsIndicative directly so that both flags
            // and RFSActionText are set together; the ticket starts indicative with the plain RFS
            // action text.
            SetDealable(false);
            ExpiryText = string.Empty;
            DatePickerText = string.Empty;
        }

        /// <summary>
        /// Overrides the base hook with an empty body, so a base-class request to show or hide the
        /// expiry date picker changes nothing on this tab.
        /// </summary>
        protected override void SetExpiryVisibilityCore(bool showDatePicker) { }

        /// <summary>
        /// The single writer for the dealable state: IsDealable takes the argument, IsIndicative
        /// takes its negation, and the button text is chosen from it.
        /// </summary>
        private void SetDealable(bool isDealable)
        {
            SetValue("IsDealable", isDealable);

            SetValue("IsIndicative", !isDealable);
            // While dealable the action offered is cancelling the stream; otherwise it is
            // requesting one.
            RFSActionText = isDealable ? Strings.Instance.CancelRfs : Strings.Instance.Rfs;
        }

        /// <summary>
        /// Looks up the strategy at a position in StrategyTypesCollection, returning null when
        /// GetItemByIndex yields no item.
        /// </summary>
        private MultiLegStrategy GetStrategyByIndex(int index)
        {
            PTListItem<MultiLegStrategy> item = GetItemByIndex(StrategyTypesCollection, index);
            return item != null ? item.valueObject : null;
        }

        /// <summary>
        /// Same lookup over DeltaHedgeTypesCollection, but a missing item maps to
        /// PTDeltaHedgeType.None because the enum cannot be null.
        /// </summary>
        private PTDeltaHedgeType GetDeltaHedgeTypeByIndex(int index)
        {
            PTListItem<PTDeltaHedgeType> item = GetItemByIndex(DeltaHedgeTypesCollection, index);
            return item != null ? item.valueObject : PTDeltaHedgeType.None;
        }
        
        #endregion
        #region Properties

        /// <summary>
        /// Separate from AskDepth/BidDepth: these hold CollectionViewSource objects, while the
        /// depth properties hold the level lists themselves.
        /// </summary>
        public CollectionViewSource AskCollection
        {
            get { return askDepthCollection; }
            set { askDepthCollection = value; }
        }

        public CollectionViewSource BidCollection
        {
            get { return bidDepthCollection; }
            set { bidDepthCollection = value; }
        }

        /// <summary>
        /// Getter and setter use the same string key; the key must match in both, or reads and
        /// writes go to different entries.
        /// </summary>
        public Guid CurrentQuoteId
        {
            get { return (Guid)GetValue("CurrentQuoteId"); }
            set { SetValue("CurrentQuoteId", value); }
        }

        /// <summary>
        /// Nullable so that null can mean no quote side; the constructor sets it to null.
        /// </summary>
        public BridgeTraderBuyIndicator? CurrentQuoteType
        {
            get { return (BridgeTraderBuyIndicator?)GetValue("CurrentQuoteType"); }
            set { SetValue("CurrentQuoteType", value); }
        }

        public string ClientOrdersId
        {
            get { return (String)GetValue("ClientOrdersId"); }
            set { SetValue("ClientOrdersId", value); }
        }

        public Guid ClientOrdersIdGuid
        {
            get { return (Guid)GetValue("ClientOrdersIdGuid"); }
            set { SetValue("ClientOrdersIdGuid", value); }
        }

        public string DeltaRowTextString
        {
            get { return (String)GetValue("DeltaRowTextString"); }
            set { SetValue("DeltaRowTextString", value); }
        }

        public bool UseDeltaForStrike
        {
            get { return (bool)GetValue("UseDeltaForStrike"); }
            set { SetValue("UseDeltaForStrike", value); }
        }

        public string BidTitleTextString
        {
            get { return (String)GetValue("BidTitleTextString"); }
            set { SetValue("BidTitleTextString", value); }
        }

        public decimal DeltaHedgeAmountSmallIncrement
        {
            get { return (decimal)GetValue("DeltaHedgeAmountSmallIncrement"); }
            set { SetValue("DeltaHedgeAmountSmallIncrement", value); }
        }

        public decimal DeltaHedgeAmountLargeIncrement
        {
            get { return (decimal)GetValue("DeltaHedgeAmountLargeIncrement"); }
            set { SetValue("DeltaHedgeAmountLargeIncrement", value); }
        }

        public IQuote SpotQuote
        {
            get { return (IQuote)GetValue("SpotQuote"); }
            set { SetValue("SpotQuote", value); }
        }

        public IQuote UnderlyingQuote
        {
            get { return (IQuote)GetValue("UnderlyingQuote"); }
            set { SetValue("UnderlyingQuote", value); }
        }

        /// <summary>
        /// Not given a value by the constructor; if GetValue returns null for an unset key, the
        /// unboxing cast to Double throws NullReferenceException.
        /// </summary>
        public Double ActualWidth
        {
            get { return (Double)GetValue("ActualWidth"); }
            set { SetValue("ActualWidth", value); }
        }

        public Double ActualHeight
        {
            get { return (Double)GetValue("ActualHeight"); }
            set { SetValue("ActualHeight", value); }
        }

        /// <summary>
        /// Pips and each greek are kept as separate bid-side and ask-side totals, all reset to 0 by
        /// the constructor.
        /// </summary>
        public Double TotalBidPips
        {
            get { return (Double)GetValue("TotalBidPips"); }
            set { SetValue("TotalBidPips", value); }
        }

        public Double TotalAskPips
        {
            get { return (Double)GetValue("TotalAskPips"); }
            set { SetValue("TotalAskPips", value); }
        }

        public Double TotalBidDelta
        {
            get { return (Double)GetValue("TotalBidDelta"); }
            set { SetValue("TotalBidDelta", value); }
        }

        public Double TotalAskDelta
        {
            get { return (Double)GetValue("TotalAskDelta"); }
            set { SetValue("TotalAskDelta", value); }
        }

        public Double TotalBidGamma
        {
            get { return (Double)GetValue("TotalBidGamma"); }
            set { SetValue("TotalBidGamma", value); }
        }

        public Double TotalAskGamma
        {
            get { return (Double)GetValue("TotalAskGamma"); }
            set { SetValue("TotalAskGamma", value); }
        }

        public Double TotalBidPsi
        {
            get { return (Double)GetValue("TotalBidPsi"); }
            set { SetValue("TotalBidPsi", value); }
        }

        public Double TotalAskPsi
        {
            get { return (Double)GetValue("TotalAskPsi"); }
            set { SetValue("TotalAskPsi", value); }
        }

        public Double TotalBidRho
        {
            get { return (Double)GetValue("TotalBidRho"); }
            set { SetValue("TotalBidRho", value); }
        }

        public Double TotalAskRho
        {
            get { return (Double)GetValue("TotalAskRho"); }
            set { SetValue("TotalAskRho", value); }
        }

        public Double TotalBidTheta
        {
            get { return (Double)GetValue("TotalBidTheta"); }
            set { SetValue("TotalBidTheta", value); }
        }

        public Double TotalAskTheta
        {
            get { return (Double)GetValue("TotalAskTheta"); }
            set { SetValue("TotalAskTheta", value); }
        }

        public Double TotalBidVega
        {
            get { return (Double)GetValue("TotalBidVega"); }
            set { SetValue("TotalBidVega", value); }
        }

        public Double TotalAskVega
        {
            get { return (Double)GetValue("TotalAskVega"); }
            set { SetValue("TotalAskVega", value); }
        }

        public Double SpotQuantity
        {
            get { return (Double)GetValue("SpotQuantity"); }
            set { SetValue("SpotQuantity", value); }
        }

        public string BidFwdPoints
        {
            get { return (string)GetValue("BidFwdPoints"); }
            set { SetValue("BidFwdPoints", value); }
        }

        public string AskFwdPoints
        {
            get { return (string)GetValue("AskFwdPoints"); }
            set { SetValue("AskFwdPoints", value); }
        }

        /// <summary>
        /// The minimum and maximum below are stored as separate values; this setter does not clamp,
        /// so the range is only applied by whatever reads those bounds.
        /// </summary>
        public decimal DeltaHedgeAmount
        {
            get { return (Decimal)GetValue("DeltaHedgeAmount"); }
            set { SetValue("DeltaHedgeAmount", value); }
        }

        public decimal DeltaHedgeAmountMaximum
        {
            get { return (Decimal)GetValue("DeltaHedgeAmountMaximum"); }
            set { SetValue("DeltaHedgeAmountMaximum", value); }
        }

        public decimal DeltaHedgeAmountMinimum
        {
            get { return (Decimal)GetValue("DeltaHedgeAmountMinimum"); }
            set { SetValue("DeltaHedgeAmountMinimum", value); }
        }

        public string AskTitleTextString
        {
            get { return (String)GetValue("AskTitleTextString"); }
            set { SetValue("AskTitleTextString", value); }
        }

        public string BidL1String
        {
            get { return (String)GetValue("BidL1String"); }
            set { SetValue("BidL1String", value); }
        }

        public string UnderlyingBidString
        {
            get { return (String)GetValue("UnderlyingBidString"); }
            set { SetValue("UnderlyingBidString", value); }
        }

        public string UnderlyingAskString
        {
            get { return (String)GetValue("UnderlyingAskString"); }
            set { SetValue("UnderlyingAskString", value); }
        }

        public string BidL2String
        {
            get { return (String)GetValue("BidL2String"); }
            set { SetValue("BidL2String", value); }
        }

        /// <summary>
        /// Held as a long and not given a value by the constructor, unlike SpotQuantity, which is a
        /// Double and starts at 0.
        /// </summary>
        public long OrderQuantity
        {
            get { return (long)GetValue("OrderQuantity"); }
            set { SetValue("OrderQuantity", value); }
        }

        public string AskL1String
        {
            get { return (String)GetValue("AskL1String"); }
            set { SetValue("AskL1String", value); }
        }

        public string BidToolTip
        {
            get { return (string)GetValue("BidToolTip"); }
            set { SetValue("BidToolTip", value); }
        }

        public string AskToolTip
        {
            get { return (string)GetValue("AskToolTip"); }
            set { SetValue("AskToolTip", value); }
        }

        public string BidLeftOffsetString
        {
            get { return (String)GetValue("BidLeftOffsetString"); }
            set { SetValue("BidLeftOffsetString", value); }
        }

        public string AskLeftOffsetString
        {
            get { return (String)GetValue("AskLeftOffsetString"); }
            set { SetValue("AskLeftOffsetString", value); }
        }

        public string AskL2String
        {
            get { return (String)GetValue("AskL2String"); }
            set { SetValue("AskL2String", value); }
        }

        /// <summary>
        /// Bid-side depth levels in an MTObservableCollection; AskDepth holds the ask side the same
        /// way.
        /// </summary>
        public MTObservableCollection<DepthLevelViewModel> BidDepth
        {
            get { return (MTObservableCollection<DepthLevelViewModel>)GetValue("BidDepth"); }
            set { SetValue("BidDepth", value); }
        }

        public MTObservableCollection<DepthLevelViewModel> AskDepth
        {
            get { return (MTObservableCollection<DepthLevelViewModel>)GetValue("AskDepth"); }
            set { SetValue("AskDepth", value); }
        }
        
        public ObservableCollection<LegViewModel> Legs
        {
            get { return (ObservableCollection<LegViewModel>)GetValue("Legs"); }
            set { SetValue("Legs", value); }
        }

        /// <summary>
        /// A value type, so an element read from GreeksList is a copy: changing its Label or Value
        /// does not change the list entry, which has to be replaced in the collection instead.
        /// </summary>
        public struct greekData
        {
            private string _label;
            public string Label
            {
                get { return _label; }
                set { _label = value; }
            }
            private string _value;
            public string Value
            {
                get { return _value; }
                set { _value = value; }
            }
        }

        public ObservableCollection<greekData> GreeksList
        {
            get { return (ObservableCollection<greekData>)GetValue("GreeksList"); }
            set { SetValue("GreeksList", value); }
        }
        public bool IsGreeksExpanderVisible
        {
            get { return (bool)GetValue("IsGreeksExpanderVisible"); }
            set { SetValue("IsGreeksExpanderVisible", value); }
        }

        /// <summary>
        /// Plain keyed write; the constructor turns this off, so the amount editor is disabled
        /// until something sets it true.
        /// </summary>
        public bool IsDeltaHedgeAmountNumericUpDownEnabled
        {
            get { return (bool)GetValue("IsDeltaHedgeAmountNumericUpDownEnabled"); }
            set
            {
                SetValue("IsDeltaHedgeAmountNumericUpDownEnabled", value);
            }
        }

        public bool IsGreeksExpanderExpanded
        {
            get { return (bool)GetValue("IsGreeksExpanderExpanded"); }
            set { SetValue("IsGreeksExpanderExpanded", value); }
        }

        public ObservableCollection<PTListItem<string>> ExpirationTypesCollection
        {
            get { return (ObservableCollection<PTListItem<string>>)GetValue("ExpirationTypesCollection"); }
            set { SetValue("ExpirationTypesCollection", value); }
        }

        public ObservableCollection<PTListItem<PTDeltaHedgeType>> DeltaHedgeTypesCollection
        {
            get { return (ObservableCollection<PTListItem<PTDeltaHedgeType>>)GetValue("DeltaHedgeTypesCollection"); }
            set { SetValue("DeltaHedgeTypesCollection", value); }
        }

        public ObservableCollection<PTListItem<MultiLegStrategy>> StrategyTypesCollection
        {
            get { return (ObservableCollection<PTListItem<MultiLegStrategy>>)GetValue("StrategyTypesCollection"); }
            set { SetValue("StrategyTypesCollection", value); }
        }

        public string IsVWAPText
        {
            get { return (String)GetValue("IsVWAPText"); }
            set { SetValue("IsVWAPText", value); }
        }

        /// <summary>
        /// Writing this flag also rewrites IsVWAPText, so the label always shows the on or off
        /// string for the last value set through here.
        /// </summary>
        public bool IsVWAP
        {
            get { return (bool)GetValue("IsVWAP"); }
            set
            {
                SetValue("IsVWAP", value);
                IsVWAPText = value ? Strings.Instance.VwapOn : Strings.Instance.VwapOff;
            }
        }

        public string RFSActionText
        {
            get { return (string)GetValue("RFSActionText"); }
            set { SetValue("RFSActionText", value); }
        }

        public bool IsManualDeltaHedge
        {
            get { return (bool)GetValue("IsManualDeltaHedge"); }
            set { SetValue("IsManualDeltaHedge", value); }
        }

        public bool IsDeltaHedgeEnabled
        {
            get { return (bool)GetValue("IsDeltaHedgeEnabled"); }
            set { SetValue("IsDeltaHedgeEnabled", value); }
        }

        public bool IsMultilegEnabled
        {
            get { return (bool)GetValue("IsMultilegEnabled"); }
            set { SetValue("IsMultilegEnabled", value); }
        }

        public bool IsDepthShown
        {
            get { return (bool)GetValue("IsDepthShown"); }
            set { SetValue("IsDepthShown", value); }
        }

        public bool IsMultilegOrForwardEnabled
        {
            get { return (bool)GetValue("IsMultilegOrForwardEnabled"); }
            set { SetValue("IsMultilegOrForwardEnabled", value); }
        }

        public bool IsSpotOrForwardEnabled
        {
            get { return (bool)GetValue("IsSpotOrForwardEnabled"); }
            set { SetValue("IsSpotOrForwardEnabled", value); }
        }

        public bool IsForwardEnabled
        {
            get { return (bool)GetValue("IsForwardEnabled"); }
            set { SetValue("IsForwardEnabled", value); }
        }

        public bool IsRFSEnabled
        {
            get { return (bool)GetValue("IsRFSEnabled"); }
            set { SetValue("IsRFSEnabled", value); }
        }

        public int LastLegChanged
        {
            get { return (int)GetValue("LastLegChanged"); }
            set { SetValue("LastLegChanged", value); }
        }

        /// <summary>
        /// The setter defers to SetDealable, so setting IsDealable = true also makes IsIndicative
        /// false and switches RFSActionText to the cancel text.
        /// </summary>
        public bool IsDealable
        {
            get { return (bool)GetValue("IsDealable"); }
            set { SetDealable(value); }
        }

        /// <summary>
        /// Inverse view of the same state: setting IsIndicative = true calls SetDealable(false).
        /// </summary>
        public bool IsIndicative
        {
            get { return (bool)GetValue("IsIndicative"); }
            set { SetDealable(!value); }
        }

        public int PriceInTypeSelectedIndex
        {
            get { return (int)GetValue("PriceInTypeSelectedIndex"); }
            set { SetValue("PriceInTypeSelectedIndex", value); }
        }

        public ObservableCollection<PTListItem<int>> PriceInTypesCollection
        {
            get { return (ObservableCollection<PTListItem<int>>)GetValue("PriceInTypesCollection"); }
            set { SetValue("PriceInTypesCollection", value); }
        }

        /// <summary>
        /// Read-only and derived on each read from ExpirationTypeSelectedIndex and
        /// ExpirationTypesCollection; there is no setter, so the selection changes only through the
        /// index.
        /// </summary>
        public PTListItem<string> SelectedExpirationType
        {
            get { return GetItemByIndex(ExpirationTypesCollection, ExpirationTypeSelectedIndex); }
        }

        /// <summary>
        /// The getter maps the current index to its enum value, with None when no item is found.
        /// </summary>
        public PTDeltaHedgeType SelectedDeltaHedgeType
        {
            get
            {
                return GetDeltaHedgeTypeByIndex(DeltaHedgeTypeSelectedIndex);
            }
            // The setter does a linear search and keeps the first match: if the same type sat at
            // positions 1 and 3, the index would become 1. A null or empty collection, or no
            // match, stores -1.
            set
            {
                int index = -1;
                if (DeltaHedgeTypesCollection != null &&
                    DeltaHedgeTypesCollection.Count > 0)
                {
                    for (int i = 0; i < DeltaHedgeTypesCollection.Count; i++)
                    {
                        // Comparison goes through GetDeltaHedgeTypeByIndex, so an index whose item
                        // comes back null compares as None.
                        if (GetDeltaHedgeTypeByIndex(i) == value)
                        {
                            index = i;
                            break;
                        }
                    }
                }
                DeltaHedgeTypeSelectedIndex = index;
            }
        }

        public MultiLegStrategy SelectedStrategy
        {
            get { return GetStrategyByIndex(StrategyTypeSelectedIndex); }
        }

        /// <summary>
        /// The getter reports the StrategyType of the selected strategy, or None when the index
        /// yields no strategy.
        /// </summary>
        public PTMultiLegStrategyType SelectedStrategyType
        {
            get
            {
                MultiLegStrategy strategy = SelectedStrategy;
                return strategy != null ? strategy.StrategyType : PTMultiLegStrategyType.None;
            }
            set
            {
                // Same search pattern as SelectedDeltaHedgeType: the first non-null strategy that
                // compares equal to the value sets the index, and -1 is stored when the collection
                // is null or empty or nothing matches.
                int index = -1;
                if (StrategyTypesCollection != null &&
                    StrategyTypesCollection.Count > 0)
                {
                    for (int i = 0; i < StrategyTypesCollection.Count; i++)
                    {
                        MultiLegStrategy strat = GetStrategyByIndex(i);
                        // Null entries are skipped before comparing, so a missing strategy is
                        // never selected.
                        if (strat != null && strat == value)
                        {
                            index = i;
                            break;
                        }
                    }
                }
                StrategyTypeSelectedIndex = index;
            }
        }

        public int ExpirationTypeSelectedIndex
        {
            get { return (int)GetValue("ExpirationTypeSelectedIndex"); }
            set { SetValue("ExpirationTypeSelectedIndex", value); }
        }

        public int ExpirationTypeExtSelectedIndex
        {
            get { return (int)GetValue("ExpirationTypeExtSelectedIndex"); }
            set { SetValue("ExpirationTypeExtSelectedIndex", value); }
        }

        public string ExpirationTypeExtToolTipText
        {
            get { return (string)GetValue("ExpirationTypeExtToolTipText"); }
            set { SetValue("ExpirationTypeExtToolTipText", value); }
        }

        public int DeltaHedgeTypeSelectedIndex
        {
            get { return (int)GetValue("DeltaHedgeTypeSelectedIndex"); }
            set { SetValue("DeltaHedgeTypeSelectedIndex", value); }
        }

        public int DeltaHedgeTypeExtSelectedIndex
        {
            get { return (int)GetValue("DeltaHedgeTypeExtSelectedIndex"); }
            set { SetValue("DeltaHedgeTypeExtSelectedIndex", value); }
        }

        public int StrategyTypeSelectedIndex
        {
            get { return (int)GetValue("StrategyTypeSelectedIndex"); }
            set { SetValue("StrategyTypeSelectedIndex", value); }
        }

        public int StrategyTypeExtSelectedIndex
        {
            get { return (int)GetValue("StrategyTypeExtSelectedIndex"); }
            set { SetValue("StrategyTypeExtSelectedIndex", value); }
        }

        /// <summary>
        /// Starts false in the constructor; the assignments shown here only store the flag and do
        /// not act on it.
        /// </summary>
        public bool QuoteRequestActive
        {
            get { return (bool)GetValue("QuoteRequestActive"); }
            set { SetValue("QuoteRequestActive", value); }
        }

        public string QuoteStatus
        {
            get { return String.Empty; }
        }

        public string BankName
        {
            get { return String.Empty; }
        }

        public string QuoteSize
        {
            get { return String.Empty; }
        }

        public string QuotePrice
        {
            get { return String.Empty; }
        }

        public bool IsBidDepth
        {
            get { return false; }
        }

        public bool IsAskDepth
        {
            get { return false; }
        }

        public int SortOrderKey
        {
            get { return 0; }
        }

        public Guid QuoteId
        {
            get { return Guid.Empty; }
        }

        public BridgeTraderBuyIndicator? QuoteType
        {
            get { return null; }
        }
        
        /// <summary>
        /// True only when both the buy and the sell buttons are enabled; if either base-class flag
        /// is false, this is false.
        /// </summary>
        public bool Enabled
        {
            get { return IsBuyButtonEnabled && IsSellButtonEnabled; }
        }
        
        #endregion
    }
}
