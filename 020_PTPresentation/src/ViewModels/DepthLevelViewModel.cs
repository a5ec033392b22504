/*
 * Holds one price level of a quote's depth for display, with every property stored in the base
 * ViewModel under a name key through GetValue and SetValue. The constructor gives each key a
 * starting value, and the two dealability flags are written together by SetDealable so they stay
 * opposites. PriceDisplay turns the text price into a SegmentedPrice for cell-style display.
 */
using System;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;
using Models;
using PTPresentation.Controls;
using Models;

namespace PTPresentation.ViewModels
{
    public class DepthLevelViewModel : ViewModel
    {
        #region Properties

        /// <summary>
        /// Seeds every key before the first read; the getters unbox with a direct cast, so a null
        /// read back for an int, Guid, double or bool property would throw.
        /// </summary>
        public DepthLevelViewModel()
        {
            SortOrderKey = 0;
            QuoteId = Guid.Empty;
            QuoteType = null;
            QuoteStatus = string.Empty;
            BankName = string.Empty;
            BankId = 0;
            QuoteSize = string.Empty;
            QuoteSizeDouble = 0.0;
            QuotePrice = string.Empty;
            QuotePriceDouble = 0.0;
            IsBankShown = false;
            IsBidDepth = false;
            IsAskDepth = false;
            OpenOrderOptions = null;
            PriceValueType = PriceValueTypes.Midpoint;
            // Starts as indicative: IsDealable false and IsIndicative true.
            SetDealable(false);
        }

        public int SortOrderKey
        {
            get { return (int)GetValue("SortOrderKey"); }
            set { SetValue("SortOrderKey", value); }
        }

        public Guid QuoteId
        {
            get { return (Guid)GetValue("QuoteId"); }
            set { SetValue("QuoteId", value); }
        }

        /// <summary>
        /// Nullable, so the null stored by the constructor unboxes cleanly.
        /// </summary>
        public BridgeTraderBuyIndicator? QuoteType
        {
            get { return (BridgeTraderBuyIndicator?)GetValue("QuoteType"); }
            set { SetValue("QuoteType", value); }
        }

        public string QuoteStatus
        {
            get { return (string)GetValue("QuoteStatus"); }
            set { SetValue("QuoteStatus", value); }
        }

        public string BankName
        {
            get { return (string)GetValue("BankName"); }
            set { SetValue("BankName", value); }
        }

        public int BankId
        {
            get { return (int)GetValue("BankId"); }
            set { SetValue("BankId", value); }
        }

        /// <summary>
        /// The text and double forms of size, like those of price, live under separate keys;
        /// setting one leaves the other unchanged.
        /// </summary>
        public string QuoteSize
        {
            get { return (string)GetValue("QuoteSize"); }
            set { SetValue("QuoteSize", value); }
        }

        public double QuoteSizeDouble
        {
            get { return (double)GetValue("QuoteSizeDouble"); }
            set { SetValue("QuoteSizeDouble", value); }
        }

        public string QuotePrice
        {
            get { return (string)GetValue("QuotePrice"); }
            set { SetValue("QuotePrice", value); }
        }

        public double QuotePriceDouble
        {
            get { return (double)GetValue("QuotePriceDouble"); }
            set { SetValue("QuotePriceDouble", value); }
        }

        public bool IsDealable
        {
            get { return (bool)GetValue("IsDealable"); }
            set { SetDealable(value); }
        }

        /// <summary>
        /// Setting IsIndicative to true stores IsDealable false and IsIndicative true, since both
        /// setters go through SetDealable.
        /// </summary>
        public bool IsIndicative
        {
            get { return (bool)GetValue("IsIndicative"); }
            set { SetDealable(!value); }
        }

        public bool IsBankShown
        {
            get { return (bool)GetValue("IsBankShown"); }
            set { SetValue("IsBankShown", value); }
        }

        public bool IsBidDepth
        {
            get { return (bool)GetValue("IsBidDepth"); }
            set { SetValue("IsBidDepth", value); }
        }

        public bool IsAskDepth
        {
            get { return (bool)GetValue("IsAskDepth"); }
            set { SetValue("IsAskDepth", value); }
        }

        public IOrders OpenOrderOptions
        {
            get { return (IOrders)GetValue("OpenOrderOptions"); }
            set { SetValue("OpenOrderOptions", value); }
        }

        public PriceValueTypes PriceValueType
        {
            get { return (PriceValueTypes)GetValue("PriceValueType"); }
            set { SetValue("PriceValueType", value); }
        }

        #endregion

        /// <summary>
        /// Provide a cell-like representation of the price
        /// </summary>
        public SegmentedPrice PriceDisplay
        {
            // Builds a new SegmentedPrice on every read from the QuotePrice text, with empty
            // strings for its other two text arguments and a fixed PriceDirection.Unchanged.
            get { return new SegmentedPrice(QuotePrice, String.Empty, String.Empty, PriceDirection.Unchanged); }
        }

        #region Private Helpers

        /// <summary>
        /// The only writer of the IsDealable and IsIndicative keys in this class, which keeps the
        /// two values opposite.
        /// </summary>
        private void SetDealable(bool isDealable)
        {
            SetValue("IsDealable", isDealable);
            SetValue("IsIndicative", !isDealable);
        }

        #endregion

    }
}
