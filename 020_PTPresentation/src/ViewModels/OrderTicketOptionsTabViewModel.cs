/*
 * Holds the options part of an order ticket tab on top of the lot size, price and cost state it
 * inherits: the strike spinner, the call/put side, the expiry list and its selection, and the
 * greek, breakeven and cost-summary text. Every property reads and writes a slot through the
 * inherited GetValue and SetValue, keyed by a string literal equal to the property name. Callers
 * report user actions through the On... methods, which re-raise them as events and change no
 * state. Data flows back in through property setters, UpdateExpiries for the expiry list, and
 * SetExpiryVisibility, which sets the date picker's visibility and the expiry list's flags
 * together.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;
using Models;
using Models.Application;

namespace PTPresentation.ViewModels
{
    public class OrderTicketOptionsTabViewModel : OrderTicketTabViewModel
    {
        /// <summary>
        /// The base OrderTicketTabViewModel constructor runs first, so the order-level defaults are
        /// already set when these options defaults are applied. The strike spinner starts at
        /// initialStrike with a range of 0 to MAX_VALUE, a step of 1 and no decimal places. A
        /// caller that needs fractional strikes must change the increment and decimal places after
        /// construction.
        /// </summary>
        public OrderTicketOptionsTabViewModel(decimal initialStrike)
        {
            IsOptionsStrikeEnabled = true;
            OptionsStrike = initialStrike;
            OptionsStrikeIncrement = 1.0M;
            OptionsStrikeMaximum = MAX_VALUE;
            OptionsStrikeMinimum = 0;
            OptionsStrikeDecimalPlaces = 0;

            PTOptionSide = BridgeTraderOptionType.Call;
            IsCallRadioButtonEnabled = true;
            IsPutRadioButtonEnabled = true;
            IsOptionsStrikeEnabled = true;
            IsDatePickerEnabled = true;
            DatePickerText = string.Empty;
            IsExpiriesComboBoxEnabled = true;
            // With -1, OptionsExpirySelectedItem returns null until a caller sets an index inside
            // a loaded expiry collection, because GetItemByIndex rejects negative indexes.
            OptionsExpirySelectedIndex = -1;
            // These two flags both start false here. SetExpiryVisibility always sets them to
            // opposite values, so this pairing lasts only until it is first called.
            OptionsExpiriesIsEditable = false;
            OptionsExpiriesIsReadOnly = false;
            ExpiryText = string.Empty;
            // The date picker starts collapsed, which is the same visibility that
            // SetExpiryVisibility(false) produces.
            OptionsDatePickerVisibility = Visibility.Collapsed;
        }

        /// <summary>
        /// This event is raised only by OnOptionsExpiriesSelectionChanged, with this instance as
        /// sender and empty arguments. Handlers must read the new choice from
        /// OptionsExpirySelectedIndex or OptionsExpirySelectedItem.
        /// </summary>
        public event EventHandler ExpiriesSelectionChanged;

        public event EventHandler StrikeValueChanged;

        public event EventHandler CallRadioButtonClicked;

        public event EventHandler PutRadioButtonClicked;

        /// <summary>
        /// Raises CallRadioButtonClicked with this instance as sender. If nothing is subscribed,
        /// the null-conditional call does nothing. PTOptionSide is not changed here, so subscribers
        /// decide what the click means.
        /// </summary>
        public void OnCallRadioButtonClick()
        {
            CallRadioButtonClicked?.Invoke(this, new EventArgs());
        }

        public void OnPutRadioButtonClick()
        {
            PutRadioButtonClicked?.Invoke(this, new EventArgs());
        }

        public void OnStrikeValueChanged()
        {
            StrikeValueChanged?.Invoke(this, new EventArgs());
        }

        public void OnOptionsExpiriesSelectionChanged()
        {
            ExpiriesSelectionChanged?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// Sets the visibility first and then delegates the flag changes to the virtual core, so an
        /// override cannot skip the visibility step. For example, true gives Visible, editable true
        /// and read-only false. False gives Collapsed, editable false and read-only true.
        /// </summary>
        public void SetExpiryVisibility(bool showDatePicker)
        {
            OptionsDatePickerVisibility = showDatePicker ? Visibility.Visible : Visibility.Collapsed;
            SetExpiryVisibilityCore(showDatePicker);
        }

        /// <summary>
        /// The base body keeps the two flags opposite to each other. An override that does not call
        /// base leaves them as they were.
        /// </summary>
        protected virtual void SetExpiryVisibilityCore(bool showDatePicker)
        {
            OptionsExpiriesIsReadOnly = !showDatePicker;
            OptionsExpiriesIsEditable = showDatePicker;
        }

        /// <summary>
        /// This and the other breakeven, greek and cost-summary strings are stored exactly as
        /// given. Nothing here computes or parses them, so callers format them before setting them.
        /// </summary>
        public string SellBreakeven
        {
            get { return (string)GetValue("SellBreakeven"); }
            set { SetValue("SellBreakeven", value); }
        }

        public string BuyBreakeven
        {
            get { return (string)GetValue("BuyBreakeven"); }
            set { SetValue("BuyBreakeven", value); }
        }

        public string Delta
        {
            get { return (string)GetValue("Delta"); }
            set { SetValue("Delta", value); }
        }

        public string Gamma
        {
            get { return (string)GetValue("Gamma"); }
            set { SetValue("Gamma", value); }
        }

        public string Theta
        {
            get { return (string)GetValue("Theta"); }
            set { SetValue("Theta", value); }
        }

        public string Vega
        {
            get { return (string)GetValue("Vega"); }
            set { SetValue("Vega", value); }
        }

        public string Vol
        {
            get { return (string)GetValue("Vol"); }
            set { SetValue("Vol", value); }
        }

        public BridgeTraderOptionType PTOptionSide
        {
            get { return (BridgeTraderOptionType)GetValue("PTOptionSide"); }
            set { SetValue("PTOptionSide", value); }
        }

        public bool IsCallRadioButtonEnabled
        {
            get { return (bool)GetValue("IsCallRadioButtonEnabled"); }
            set { SetValue("IsCallRadioButtonEnabled", value); }
        }

        public bool IsPutRadioButtonEnabled
        {
            get { return (bool)GetValue("IsPutRadioButtonEnabled"); }
            set { SetValue("IsPutRadioButtonEnabled", value); }
        }

        public bool IsOptionsStrikeEnabled
        {
            get { return (bool)GetValue("IsOptionsStrikeEnabled"); }
            set { SetValue("IsOptionsStrikeEnabled", value); }
        }

        /// <summary>
        /// Nothing here clamps the strike to OptionsStrikeMinimum and OptionsStrikeMaximum or
        /// rounds it to OptionsStrikeDecimalPlaces. Those values are only stored alongside it.
        /// </summary>
        public decimal OptionsStrike
        {
            get { return (decimal)GetValue("OptionsStrike"); }
            set { SetValue("OptionsStrike", value); }
        }

        public IOptionQuote OptionQuote
        {
            get { return (IOptionQuote)GetValue("OptionQuote"); }
            set { SetValue("OptionQuote", value); }
        }

        public decimal OptionsStrikeMaximum
        {
            get { return (decimal)GetValue("OptionsStrikeMaximum"); }
            set { SetValue("OptionsStrikeMaximum", value); }
        }

        public decimal OptionsStrikeMinimum
        {
            get { return (decimal)GetValue("OptionsStrikeMinimum"); }
            set { SetValue("OptionsStrikeMinimum", value); }
        }

        public decimal OptionsStrikeIncrement
        {
            get { return (decimal)GetValue("OptionsStrikeIncrement"); }
            set { SetValue("OptionsStrikeIncrement", value); }
        }

        public decimal OptionsStrikeIncrementBackup
        {
            get { return (decimal)GetValue("OptionsStrikeIncrementBackup"); }
            set { SetValue("OptionsStrikeIncrementBackup", value); }
        }

        public int OptionsStrikeDecimalPlaces
        {
            get { return (int)GetValue("OptionsStrikeDecimalPlaces"); }
            set { SetValue("OptionsStrikeDecimalPlaces", value); }
        }

        public bool IsExpiriesComboBoxEnabled
        {
            get { return (bool)GetValue("IsExpiriesComboBoxEnabled"); }
            set { SetValue("IsExpiriesComboBoxEnabled", value); }
        }

        /// <summary>
        /// This is an index into OptionsExpiriesCollection, with -1 meaning no selection.
        /// UpdateExpiries does not reset it, so after a new list loads, the same index points at
        /// whatever item now sits there. If the index is past the end, OptionsExpirySelectedItem
        /// returns null.
        /// </summary>
        public int OptionsExpirySelectedIndex
        {
            get { return (int)GetValue("OptionsExpirySelectedIndex"); }
            set { SetValue("OptionsExpirySelectedIndex", value); }
        }

        public string BidBreakEven
        {
            get { return (string)GetValue("BidBreakEven"); }
            set { SetValue("BidBreakEven", value); }
        }

        public string OptionStrikeToolTipText
        {
            get { return (string)GetValue("OptionStrikeToolTipText"); }
            set { SetValue("OptionStrikeToolTipText", value); }
        }

        public string AskBreakEven
        {
            get { return (string)GetValue("AskBreakEven"); }
            set { SetValue("AskBreakEven", value); }
        }

        public string CostSummaryStrikeValue
        {
            get { return (string)GetValue("CostSummaryStrikeValue"); }
            set { SetValue("CostSummaryStrikeValue", value); }
        }

		    public string CostSummarySymbolName
        {
            get { return (string)GetValue("CostSummarySymbolName"); }
            set { SetValue("CostSummarySymbolName", value); }
        }

		    public string CostSummaryExpirationDate
        {
            get { return (string)GetValue("CostSummaryExpirationDate"); }
            set { SetValue("CostSummaryExpirationDate", value); }
        }

		    public string CostSummaryBidPremium
        {
            get { return (string)GetValue("CostSummaryBidPremium"); }
            set { SetValue("CostSummaryBidPremium", value); }
        }

		    public string CostSummaryAskPremium
        {
            get { return (string)GetValue("CostSummaryAskPremium"); }
            set { SetValue("CostSummaryAskPremium", value); }
        }

        public ObservableCollection<PTListItem<ExpiryDisplay>> OptionsExpiriesCollection
        {
            get { return (ObservableCollection<PTListItem<ExpiryDisplay>>)GetValue("OptionsExpiriesCollection"); }
            set { SetValue("OptionsExpiriesCollection", value); }
        }

        public string CostSummaryLotSize
        {
            get { return (string)GetValue("CostSummaryLotSize"); }
            set { SetValue("CostSummaryLotSize", value); }
        }

        public string CostSummaryBaseCurrency
        {
            get { return (string)GetValue("CostSummaryBaseCurrency"); }
            set { SetValue("CostSummaryBaseCurrency", value); }
        }

        /// <summary>
        /// Copies the items, in order, into a new ObservableCollection and then assigns it in one
        /// step. The previously assigned collection object is left unchanged. An empty list yields
        /// an empty collection, and a null list throws NullReferenceException at the foreach.
        /// </summary>
        public void UpdateExpiries(List<PTListItem<ExpiryDisplay>> ExpiriesList)
        {
            ObservableCollection<PTListItem<ExpiryDisplay>> tmp = new ObservableCollection<PTListItem<ExpiryDisplay>>();
            foreach (PTListItem<ExpiryDisplay> item in ExpiriesList)
            {
                tmp.Add(item);
            }

            OptionsExpiriesCollection = tmp;
        }

        public bool IsDatePickerEnabled
        {
            get { return (bool)GetValue("IsDatePickerEnabled"); }
            set { SetValue("IsDatePickerEnabled", value); }
        }

        public string ExpiryText
        {
            get { return (string)GetValue("ExpiryText"); }
            set { SetValue("ExpiryText", value); }
        }

        public string DatePickerText
        {
            get { return (string)GetValue("DatePickerText"); }
            set { SetValue("DatePickerText", value); }
        }

        public bool OptionsExpiriesIsReadOnly
        {
            get { return (bool)GetValue("OptionsExpiriesIsReadOnly"); }
            set { SetValue("OptionsExpiriesIsReadOnly", value); }
        }

        public bool OptionsExpiriesIsEditable
        {
            get { return (bool)GetValue("OptionsExpiriesIsEditable"); }
            set { SetValue("OptionsExpiriesIsEditable", value); }
        }

        public Visibility OptionsDatePickerVisibility
        {
            get { return (Visibility)GetValue("OptionsDatePickerVisibility"); }
            set { SetValue("OptionsDatePickerVisibility", value); }
        }

        /// <summary>
        /// Resolved through GetItemByIndex on every read and never stored. For example, with three
        /// expiries, index 2 returns the third item, while index 3, index -1 or a null collection
        /// return null.
        /// </summary>
        public PTListItem<ExpiryDisplay> OptionsExpirySelectedItem
        {
            get
            {
                return GetItemByIndex<ExpiryDisplay>(OptionsExpiriesCollection, OptionsExpirySelectedIndex);
            }
        }
    }
}
