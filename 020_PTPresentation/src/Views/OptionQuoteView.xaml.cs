/*
 * Shows a scrollable window of an option chain positioned relative to the at-the-money index, and
 * routes scroll and order commands from the view to its view model. The scroll handlers move a row
 * offset by one, copy the offset and visible row count to the view model, and then make the list's
 * ItemsSource binding re-read its source. ListSubsetter turns a quote, an offset and a row count
 * into one reused collection of MutableOptionChainItem rows. Each row copies strike, decimal
 * places, call and put from a chain item, converts prices into segmented form and marks itself as
 * above or below spot. StrikePriceFormatter formats strikes using the option instrument that is
 * set on it whenever the data context changes.
 */
namespace PTPresentation.Views
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Windows;
    using System.Windows.Input;
    using System.Windows.Data;
    using System.Windows.Controls;
    using System.Windows.Controls.Primitives;
    using System.Globalization;
    using System.Windows.Media.Animation;

    using Telerik.Windows.Controls.Input;

    using BridgeTraderInterfaces;

    using FxBPricesInterfaces;

    using Models;
    using Models.Application;

    using PTPresentation.Commands;
    using PTPresentation.Controls;
    using PTPresentation.ViewModels;
    using PTPresentation.Util;

    /// <summary>
    /// Interaction logic for OptionQuoteView.xaml
    /// </summary>
    public partial class OptionQuoteView : UserControl
    {
        /// <summary>
        /// Registered without metadata, so the value is 0 until XAML or code sets it. With 0 rows,
        /// canScroll downward only checks the at-the-money index plus the offset against the chain
        /// length.
        /// </summary>
        public static DependencyProperty VisibleRowsProperty = DependencyProperty.Register("VisibleRows", typeof(uint), typeof(OptionQuoteView));
        public uint VisibleRows
        {
            get { return (uint)this.GetValue(VisibleRowsProperty); }
            set { this.SetValue(VisibleRowsProperty, value); }
        }

        /// <summary>
        /// The registered name is RowOffset, and the CLR wrapper below is spelled RowOffSet.
        /// Bindings and styles must use the registered name.
        /// </summary>
        public static DependencyProperty RowOffsetProperty = DependencyProperty.Register("RowOffset", typeof(int), typeof(OptionQuoteView));
        public int RowOffSet
        {
            get { return (int)this.GetValue(RowOffsetProperty); }
            set { this.SetValue(RowOffsetProperty, value); }
        }

        /// <summary>
        /// Creates a new instance.
        /// </summary>

        public OptionQuoteView()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Determines if scrolling is possible given the present state.
        /// </summary>
        /// <param name="count">The number of items available.</param>
        /// <param name="visibleRows">The number of rows visible at once.</param>
        /// <param name="atm">The atm index (per list)</param>
        /// <param name="offset">The current offset.</param>
        /// <param name="up">Determines if the query is down or up (up is true).</param>
        bool canScroll(int count, int visibleRows, int atm, int offset, bool up)
        {
            // Up is allowed while the first shown index (atm + offset) is above 0. Down is allowed
            // while the index just past the last shown row is still inside the list. Example:
            // count 20, visibleRows 5, atm 10. With offset -10, up gives 0 > 0, which is false.
            // With offset 5, down gives 10 + 5 + 5 = 20 < 20, which is also false.
            return up ? (atm + offset) > 0 : (atm + visibleRows + offset) < count;
        }


        /// <summary>
        /// Handles the scroll execution.
        /// </summary>

        void CommandBinding_ScrollExecuted(object sender, ExecutedRoutedEventArgs e)
        {
            // Only line-up and line-down are handled; any other command routed here is ignored.
            if (e.Command == ScrollBar.LineUpCommand || e.Command == ScrollBar.LineDownCommand)
            {
                var m = DataContext as OptionQuoteViewModel;
                // A quote that is not an IPTOptionQuote gives null, so nothing scrolls.
                var q = m == null ? null : m.Quote as IPTOptionQuote;
                if (q != null)
                {
                    var l = q.OptionChain;
                    var offset = RowOffSet;
                    var visibleRows = Convert.ToInt32(VisibleRows);
                    var lineUpCommand = e.Command == ScrollBar.LineUpCommand;
                    // The limits are checked again here because the chain or the at-the-money
                    // index may have changed since CanExecute last ran.
                    if (l != null && canScroll(l.Count, visibleRows, q.AtTheMoneyIndex, offset, lineUpCommand))
                    {
                        // Each command moves the window by exactly one row. The new offset is
                        // stored on the dependency property first and then copied to the view
                        // model, so both hold the same value.
                        RowOffSet = offset + (lineUpCommand ? -1 : 1);
                        m.RowOffset = RowOffSet;
                        m.VisibleRows = VisibleRows;
                        // Forces the ItemsSource binding to fetch its value again, so the
                        // displayed rows follow the new offset without waiting for a source change
                        // notification.
                        var expr = list.GetBindingExpression(ItemsControl.ItemsSourceProperty);
                        if (expr != null)
                            expr.UpdateTarget();
                    }
                }
            }
        }

        void CommandBinding_ScrollCanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // Every time WPF queries this command, the view model is synchronised with the view's
            // current row count and offset, even when scrolling turns out to be disabled.
            var m = DataContext as OptionQuoteViewModel;
            var q = m == null ? null : m.Quote as IPTOptionQuote;
            var l = q == null ? null : q.OptionChain;
            if (m != null)
            {
                m.VisibleRows = VisibleRows;
                m.RowOffset = RowOffSet;
            }
            // With no view model, quote or chain, l stays null and scrolling is disabled in both
            // directions.
            e.CanExecute = l != null && canScroll(l.Count, Convert.ToInt32(VisibleRows), q.AtTheMoneyIndex, RowOffSet,
                e.Command == ScrollBar.LineUpCommand);
        }


        void CommandBinding_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            var m = DataContext as OptionQuoteViewModel;
            // Only OrderCommands.Buy maps to a buy; every other command bound to this handler
            // places a sell.
            var s = e.Command == OrderCommands.Buy ? Side.Buy : Side.Sell;
            // A non-null parameter means an order on one chain row for a call or put. A null
            // parameter means a cash order on the whole quote.
            if (e.Parameter != null)
            {
                // The parameter may be the enum value itself or its name as text. Enum.Parse
                // throws on a name it does not recognise.
                var optionType = e.Parameter is BridgeTraderOptionType
                    ? (BridgeTraderOptionType)e.Parameter
                    : (BridgeTraderOptionType)Enum.Parse(typeof(BridgeTraderOptionType), e.Parameter.ToString());
                // The row's chain item is taken from the DataContext of whichever element raised
                // the command, whether it is a content element or a normal framework element.
                var item = e.OriginalSource is FrameworkContentElement
                    ? ((FrameworkContentElement)e.OriginalSource).DataContext
                    : ((FrameworkElement)e.OriginalSource).DataContext;
                if (m != null && m.QuoteRequest != null && item is IOptionChainItem)
                {
                    // Instruments that are not Option<FX> are cast as Option<CFD>. Row orders set
                    // IsCashOrder to false before placing the order.
                    if (m.QuoteRequest.Instrument is Option<FX>)
                        ((Option<FX>) m.QuoteRequest.Instrument).IsCashOrder = false;
                    else
                        ((Option<CFD>) m.QuoteRequest.Instrument).IsCashOrder = false;

                    // This path leaves e.Handled unchanged, so the command can keep routing.
                    m.Order(optionType, s, (IOptionChainItem)item);
                }
            }
            else
            {
                if (m != null && m.QuoteRequest != null && m.Quote != null)
                {
                    if (m.QuoteRequest.Instrument is Option<FX>)
                        ((Option<FX>) m.QuoteRequest.Instrument).IsCashOrder = true;
                    else
                        ((Option<CFD>) m.QuoteRequest.Instrument).IsCashOrder = true;

                    // Cash orders set IsCashOrder to true, pass only the side, and mark the
                    // command handled only when an order was actually placed.
                    m.Order(s);
                    e.Handled = true;
                }
                else
                    e.Handled = false;
            }
        }

        /// <summary>
        /// Per-row commands, which carry a parameter, are always enabled and validated in the
        /// Executed handler. Cash orders need a view model that already holds a quote.
        /// </summary>
        void CommandBinding_CanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            if (e.Parameter == null)
            {
                var m = DataContext as OptionQuoteViewModel;
                e.CanExecute = m != null && m.Quote != null;
            }
            else
                e.CanExecute = true;
        }

        /// <summary>
        /// Configures the format converter's instrument.
        /// </summary>
        private void UserControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // TryFindResource returns null instead of throwing, so a missing or differently typed
            // formatter resource is skipped.
            var converter = TryFindResource("PriceFormatter") as StrikePriceFormatter;
            var m = e.NewValue as OptionQuoteViewModel;
            // The as cast gives null for non-option instruments, and the formatter then falls back
            // to a strike precision of 3.
            if (converter != null && m != null)
                converter.Instrument = m.QuoteRequest.Instrument as IOption;
        }

        /// <summary>
        /// Gets the list size.
        /// </summary>
        public System.Windows.Size DesiredListSize
        {
            // DesiredSize reflects the list's most recent measure pass, not its arranged size.
            get { return this.list.DesiredSize; }
        }
    }

    /// <summary>
    /// A row view model wrapping one option chain item. ListSubsetter reuses these objects as the
    /// window scrolls, so rows update in place instead of being rebuilt.
    /// </summary>
    public class MutableOptionChainItem : ViewModel, IOptionChainItem
    {
        private readonly Instrument instrument;
        private readonly SegmentedPriceConverter spc;
        private readonly IPTOptionQuote quote;

        public MutableOptionChainItem(IPTOptionQuote quote)
        {
            // Setting Strike runs recalc with spot 0, which sets ATM to -1 (0 <= 0). The next line
            // then resets ATM to 0.
            Strike = 0.0;
            ATM = 0;
            this.quote = quote;
            // The quote must be non-null here; it is dereferenced to get its instrument.
            this.instrument = quote.Request.Instrument;
            // The converter takes its precision from the instrument and is shared by all call and
            // put price conversions for this row.
            spc = new SegmentedPriceConverter()
            {
                BigNums = 0,
                FractionalPrecision = 1,
                Precision = instrument.Precision
            };
        }

        public Instrument Instrument
        {
            get { return instrument; }
        }

        public double Strike
        {
            get { return (double)GetValue("Strike"); }
            private set
            {
                SetValue("Strike", value);
                recalc();
            }
        }

        public int DecimalPlaces
        {
            get { return (int)GetValue("DecimalPlaces"); }
            private set
            {
                SetValue("DecimalPlaces", value);
                recalc();
            }
        }


        //Expose the skipped item to UI for display pupose
        public IOptionChainItem OptionChainItem
        {
            get { return (IOptionChainItem)GetValue("OptionChainItem"); }
            set
            {
                SetValue("OptionChainItem", value);
                // Strike and DecimalPlaces are copied before Call and Put, whose setters build the
                // segmented pairs. A null item resets everything to zero or empty.
                Strike = value == null ? 0.0 : value.Strike;
                DecimalPlaces = value == null ? 0 : value.DecimalPlaces;
                Call = value == null ? null : value.Call;
                this.Put = value == null ? null : value.Put;
                // The tooltip, tradeable and quote properties read OptionChainItem directly and
                // store nothing, so their changes must be announced by hand here.
                OnPropertyChanged("SegmentedCallBidToolTip");
                OnPropertyChanged("SegmentedCallAskToolTip");
                OnPropertyChanged("SegmentedPutBidToolTip");
                OnPropertyChanged("SegmentedPutAskToolTip");
                OnPropertyChanged("IsCallsBidAskTradeable");
                OnPropertyChanged("IsPutsBidAskTradeable");
                OnPropertyChanged("PutQuote");
                OnPropertyChanged("CallQuote");
            }
        }


        /// <summary>
        /// Sets the spot price; recalculates in response to the change.
        /// </summary>
        public double Spot
        {
            get { return spot; }
            set
            {
                // Spot is kept in a plain field and raises no change notification itself. Only the
                // ATM it feeds through recalc is observable.
                spot = value;
                recalc();
            }
        }

        private double spot;

        public int ATM
        {
            get
            {
                // An unset ATM reads as 0 instead of failing on unboxing a null.
                return GetValue("ATM") == null ? 0 : (int)GetValue("ATM");
            }
            private set
            {
                SetValue("ATM", value);
            }
        }

        public IPricePair Call
        {
            get { return (IPricePair)GetValue("Call"); }
            private set
            {
                SetValue("Call", value);
                // Volatility-quoted pairs are converted with a percent format, and plain prices
                // with the converter's default. A null pair becomes the shared empty nullPair.
                if (value != null && value.IsVol)
                    SegmentedCall = value == null ? nullPair : new SegmentedPricePair(convertPercent(value.Bid.Price), convertPercent(value.Offer.Price));
                else
                    SegmentedCall = value == null ? nullPair : new SegmentedPricePair(convert(value.Bid.Price), convert(value.Offer.Price));
            }
        }

        public IPricePair Put
        {
            get { return (IPricePair)GetValue("Put"); }
            private set
            {
                SetValue("Put", value);
                if (value != null && value.IsVol)
                    SegmentedPut = value == null ? nullPair : new SegmentedPricePair(convertPercent(value.Bid.Price), convertPercent(value.Offer.Price));
                else
                    SegmentedPut = value == null ? nullPair : new SegmentedPricePair(convert(value.Bid.Price), convert(value.Offer.Price));
            }
        }

        public SegmentedPricePair SegmentedCall
        {
            get { return (SegmentedPricePair)GetValue("SegmentedCall"); }
            private set { SetValue("SegmentedCall", value); }
        }

        public SegmentedPricePair SegmentedPut
        {
            get { return (SegmentedPricePair)GetValue("SegmentedPut"); }
            private set { SetValue("SegmentedPut", value); }
        }

        public string SegmentedCallBidToolTip
        {
            get
            {
                // Returns null when there is no quote, chain item or call quote. Any exception
                // from the tooltip lookup is swallowed and also gives null, so the cell simply
                // shows no tooltip.
                if (quote != null && OptionChainItem != null && OptionChainItem.CallQuote != null)
                {
                    string tip;
                    try
                    {
                        tip = ApplicationModel.FinancialDataOptionsTooltipInstance.GetOptionQuoteToolTip(
                            OptionChainItem.CallQuote, BridgeTraderBuyIndicator.Bid,
                            OptionChainItem.DecimalPlaces);
                    }
                    catch
                    {
                        tip = null;
                    }

                    return tip;
                }
                return null;
            }
        }

        public string SegmentedCallAskToolTip
        {
            get
            {
                // Same as the bid tooltip, but asks for the offer side of the call quote.
                if (quote != null && OptionChainItem != null && OptionChainItem.CallQuote != null)
                {
                    string tip;
                    try
                    {
                        tip = ApplicationModel.FinancialDataOptionsTooltipInstance.GetOptionQuoteToolTip(
                            OptionChainItem.CallQuote, BridgeTraderBuyIndicator.Offer,
                            OptionChainItem.DecimalPlaces);
                    }
                    catch
                    {
                        tip = null;
                    }

                    return tip;
                }
                return null;
            }
        }

        public string SegmentedPutBidToolTip
        {
            get
            {
                // Same pattern for the put quote's bid side.
                if (quote != null && OptionChainItem != null && OptionChainItem.PutQuote != null)
                {
                    string tip;
                    try
                    {
                        tip = ApplicationModel.FinancialDataOptionsTooltipInstance.GetOptionQuoteToolTip(
                            OptionChainItem.PutQuote, BridgeTraderBuyIndicator.Bid,
                            OptionChainItem.DecimalPlaces);
                    }
                    catch
                    {
                        tip = null;
                    }

                    return tip;
                }
                return null;
            }
        }

        public string SegmentedPutAskToolTip
        {
            get
            {
                // Same pattern for the put quote's offer side.
                if (quote != null && OptionChainItem != null && OptionChainItem.PutQuote != null)
                {
                    string tip;
                    try
                    {
                        tip = ApplicationModel.FinancialDataOptionsTooltipInstance.GetOptionQuoteToolTip(
                            OptionChainItem.PutQuote, BridgeTraderBuyIndicator.Offer,
                            OptionChainItem.DecimalPlaces);
                    }
                    catch
                    {
                        tip = null;
                    }

                    return tip;
                }
                return null;
            }
        }

        /// <summary>
        /// This and the next three properties read straight through to the wrapped item, so
        /// OptionChainItem must already be set.
        /// </summary>
        public bool IsCallsBidAskTradeable
        {
            get { return OptionChainItem.IsCallsBidAskTradeable; }
        }

        public bool IsPutsBidAskTradeable
        {
            get { return OptionChainItem.IsPutsBidAskTradeable; }
        }

        public IOptionQuote PutQuote
        {
            get { return OptionChainItem.PutQuote; }
        }

        public IOptionQuote CallQuote
        {
            get { return OptionChainItem.CallQuote; }
        }

        /// <summary>
        /// Recalculates the at-the-money setting.
        /// </summary>

        void recalc()
        {
            // ATM becomes -1 when the strike is at or below spot and 1 when it is above. Example:
            // with spot 1.10, a strike of 1.10 gives -1 and a strike of 1.12 gives 1.
            var s = Spot;
            var atm = GetValue("Strike") != null ? Strike : 0.0;
            ATM = atm <= s ? -1 : 1;
        }

        /// <summary>
        /// Converts system double to SegementedPrice.
        /// </summary>
        /// <param name="price"></param>
        private SegmentedPrice convert(double price)
        {
            // A null parameter makes the converter use its own default format.
            return (SegmentedPrice)spc.Convert(price, typeof(SegmentedPrice), null, CultureInfo.CurrentCulture);
        }

        private SegmentedPrice convertPercent(double price)
        {
            // The "0.00 %" format parameter is used for volatility-quoted prices.
            return (SegmentedPrice)spc.Convert(price, typeof(SegmentedPrice), "0.00 %", CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Gets a pair, identified by the Call/Put side.
        /// </summary>
        /// <param name="side">The side of the pair.</param>
        public IPricePair PricePair(BridgeTraderOptionType side)
        {
            // Any value other than Call returns the put pair.
            return side != BridgeTraderOptionType.Call ? Put : Call;
        }

        /// <summary>
        /// One empty pair is shared by all rows and used whenever a call or put is absent.
        /// </summary>
        private static readonly SegmentedPricePair nullPair = new SegmentedPricePair(new SegmentedPrice(), new SegmentedPrice());
    }

    #region List control management
    //A IMultiValueConverter to handle binding list to sublist
    class ListSubsetter : IMultiValueConverter
    {
        /// <summary>
        /// The same collection instance is returned on every conversion and mutated in place, so
        /// the bound list keeps one source and only sees item changes.
        /// </summary>
        readonly ObservableCollection<MutableOptionChainItem> items = new ObservableCollection<MutableOptionChainItem>();

        /// <summary>
        /// Converts the binding data.
        /// </summary>
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            //Ensure that we received the values we expected and that I haven't forgotten about them.
            if (values[1] != null && values[2] != null && values[1] is int && values[2] is uint)
            {
                // Expected values are the quote, an int offset and a uint visible row count.
                // Otherwise the previous rows are returned unchanged.
                var q = values[0] as IPTOptionQuote;
                var offset = (int)values[1];
                var visibleRows = System.Convert.ToInt32((uint)values[2]);
                var l = q == null ? null : q.OptionChain;
                var atm = q == null ? 0 : q.AtTheMoneyIndex;
                // The first index is clamped at 0. Example: atm 3 with offset -5 gives first 0.
                var first = Math.Max(0, atm + offset);
                var count = l == null ? 0 : l.Count;
                // The strike of the at-the-money row serves as the spot for every row's
                // above/below mark. It is 0 when there is no chain or the index falls outside it.
                var spot = (q != null && q.OptionChain != null && q.AtTheMoneyIndex < q.OptionChain.Count) ? q.OptionChain[q.AtTheMoneyIndex].Strike : 0;
                for (int i = 0; i < visibleRows; i++)
                {
                    int index = first + i;
                    // Once the window runs past the chain's end, trailing rows from i onward are
                    // removed. Example: count 12, first 10, 5 rows. Indexes 10 and 11 fill rows 0
                    // and 1; at i = 2 the index is 12, and items are trimmed to 2.
                    if (index >= count)
                    {
                        while (i < items.Count)
                            items.RemoveAt(items.Count - 1);
                    }
                    else
                    {
                        // Rows are appended when the collection is short. A row is replaced when
                        // its instrument differs by reference from the quote's instrument.
                        // Otherwise the existing row is refilled with the new chain item and spot.
                        if (i >= items.Count)
                            items.Add(new MutableOptionChainItem(q) { OptionChainItem = l[index], Spot = spot });
                        else if (items[i].Instrument != q.Request.Instrument)
                            items[i] = new MutableOptionChainItem(q) { OptionChainItem = l[index], Spot = spot };
                        else
                        {
                            items[i].OptionChainItem = l[index];
                            items[i].Spot = spot;
                        }
                    }
                }
            }
            // Returned even when the inputs did not match, so the list keeps showing its last
            // rows.
            return items;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            // Only one-way binding is supported; converting back throws.
            throw new NotImplementedException();
        }
    }
    #endregion

    #region Formatters

    /// <summary>
    /// Converts a strike price to a string, based on its maximum precision.
    /// </summary>

    [ValueConversion(typeof(double), typeof(string))]
    class StrikePriceFormatter : IValueConverter
    {
        /// <summary>
        /// Gets the instrument.
        /// </summary>
        public IOption Instrument
        { get; set; }

        /// <summary>
        /// Converts the price.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A string converter parameter is used as the format directly. Otherwise the format is
            // built from the instrument's strike precision, or from 3 when no instrument is set.
            var format = parameter as string;
            if (format == null)
            {
                var precision = (uint) (Instrument == null ? 3 : Instrument.StrikePrecision);
                format = ApplicationModel.FinancialDataFormatsInstance.GetStrikeFormatString((int) precision);
            }
            // The value must be a boxed double. ToString uses the thread's current culture, not
            // the culture argument.
            return ((double)value).ToString(format);
        }

        public object ConvertBack(object value, Type targetTypes, object parameter, CultureInfo culture)
        {
            // One-way only; converting back throws.
            throw new NotImplementedException();
        }
    }
    #endregion
}
