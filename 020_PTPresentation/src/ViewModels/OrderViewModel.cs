/*
 * Backs an order ticket form, holding the order fields in the base class's keyed store and keeping
 * dependent values in step. The order type picks the allowed sides, the instrument and lot sizer
 * give LotSize, and Amount times LotSize gives Notional. Assigning a Quote fills the instrument,
 * amount and price from the market and passes the quote on to any attached contingent stop or
 * take-profit model. Derive builds those contingent models from this one, and ToOrder turns the
 * current fields into an order through OrderFactory.
 */
using FxBPricesInterfaces;
using BridgeTraderInterfaces;
using Models;
using PTPresentation.Util;
using System;
using System.Collections.Generic;
using System.Linq;

namespace PTPresentation.ViewModels
{
    public class OrderViewModel : ViewModel, FormViewModel {
        public OrderViewModel(BridgeTraderOrderType orderType, Models.Side side) {
            // Offers every order type. The initial values set below also put a value in the store
            // before the unboxing getters for Amount and IsManagingRisk are read.
            OrderTypes = Enum.GetValues(typeof(BridgeTraderOrderType)).Cast<BridgeTraderOrderType>().ToList();
            OrderType = orderType;
            Side = side;
            OrderLifetime = Models.OrderLifetime.GoodUntilCancel;
            Amount = 1;
            IsManagingRisk = false;
        }

        public OrderViewModel()
            : this(BridgeTraderOrderType.Limit, Models.Side.Sell) {
        }

        /// <summary>
        /// Runs the main constructor first and then Quote. No price is stored yet, so the Quote
        /// setter copies the quote's amount and price, and the assignments that follow then
        /// overwrite those with the order's own values.
        /// </summary>
        public OrderViewModel(Models.IPTOrder order) : this(order.OrderType, order.Side) {
            Quote = order.Quote;
            Instrument = order.Instrument;
            OrderType = order.OrderType;
            Side = order.Side;
            Amount = order.Amount;
            Account = order.Account;
            Price = order.Price;
        }

        public ulong Amount {
            get { return (ulong)GetValue("Amount"); }
            set {
                var current = GetValue("Amount");
                // Writes the value and raises Notional only on a real change. The null check
                // covers the first assignment, when the store holds nothing to unbox.
                if (current == null || value != (ulong) current) {
                    SetValue("Amount", value);
                    OnPropertyChanged("Notional");
                }
            }
        }

        public ulong LotSize { 
            get {
                var lotSizer = LotSizer;
                var instrument = Instrument;
                // Falls back to 1 when either input is missing, so Notional then equals Amount.
                return lotSizer != null && instrument != null  ? instrument.accept(lotSizer) : 1;
            }
        }

        public Models.LotSizer LotSizer {
            get { return (Models.LotSizer)GetValue("LotSizer"); }
            set {
                SetValue("LotSizer", value);
                OnPropertyChanged("LotSize");
                OnPropertyChanged("Notional");
            }
        }

        public ulong Notional {
            get { return Amount * LotSize; }
            set {
                // Integer division rounds down to whole units. With LotSize 1000000, entering
                // 2500000 sets Amount to 2, and Notional then reads 2000000, which the extra
                // notification pushes back to the view.
                Amount = value / LotSize;
                OnPropertyChanged("Notional");
            }
        }

        public BridgeTraderOrderType OrderType {
            get { return (BridgeTraderOrderType)GetValue("OrderType"); }
            set {
                SetValue("OrderType", value);
                // Order types other than Limit and StopLoss leave Sides as it was.
                switch (value) {
                    case BridgeTraderOrderType.Limit:
                        Sides = new[] {Models.Side.Sell, Models.Side.Buy};
                        break;
                    case BridgeTraderOrderType.StopLoss:
                        Sides = new[] {Models.Side.Unspecified, Models.Side.Close};
                        break;
                }
            }
        }

        public IList<BridgeTraderOrderType> OrderTypes {
            get { return (IList<BridgeTraderOrderType>)GetValue("OrderTypes"); }
            set { SetValue("OrderTypes", value); }
        }

        /// <summary>
        /// Reads 0 until a price is stored; the store keeps null then so the Quote setter can tell.
        /// </summary>
        public double Price {
            get { return (double)(GetValue("Price") ?? 0.0); }
            set { SetValue("Price", value); }
        }

        public Models.Side Side {
            get { return (Models.Side)GetValue("Side"); }
            set { SetValue("Side", value); }
        }

        public Models.Side[] Sides {
            get { return (Models.Side[])GetValue("Sides"); }
            set { SetValue("Sides", value); }
        }

        public Models.Instrument Instrument {
            get { return (Models.Instrument)GetValue("Instrument"); }
            set {
                SetValue("Instrument", value);
                OnPropertyChanged("LotSize");
            }
        }

        public string Account {
            get { return (string)GetValue("Account"); }
            set { SetValue("Account", value); }
        }

        public Models.OrderLifetime OrderLifetime {
            get { return (Models.OrderLifetime)GetValue("OrderLifetime"); }
            set { SetValue("OrderLifetime", value); }
        }

        public OrderViewModel ContingentLimit {
            get { return (OrderViewModel)GetValue("ContingentLimit"); }
            set {
                SetValue("ContingentLimit", value);
                UpdateIsManagingRisk();
            }
        }

        public OrderViewModel ContingentStop {
            get { return (OrderViewModel)GetValue("ContingentStop"); }
            set {
                SetValue("ContingentStop", value);
                UpdateIsManagingRisk();
            }
        }

        private void UpdateIsManagingRisk() {
            // True while either contingent order is attached.
            IsManagingRisk = ContingentStop != null || ContingentLimit != null;
        }

        public bool IsManagingRisk {
            get { return (bool)GetValue("IsManagingRisk"); }
            set { SetValue("IsManagingRisk", value); }
        }

        /// <summary>
        /// Kept in a plain field instead of the keyed store, so assigning Quote raises no change
        /// notification of its own.
        /// </summary>
        private Models.IQuote quote;

        public Models.IQuote Quote {
            get {
                return quote;
            }

            set {
                quote = value;
                if (value != null) {
                    Instrument = quote.Request.Instrument;
                    // Amount and price are taken from the quote for a Limit order, or for any
                    // order type while no price has been stored. Otherwise only the instrument
                    // follows the quote, and the entered price is kept.
                    if (GetValue("Price") == null || OrderType == BridgeTraderOrderType.Limit) {
                        Amount = quote.Amount;

                        object side = GetValue("Side");
                        // The type check skips the price when no side is stored yet.
                        if(side is Models.Side) {
                            Price = quote.Tick((Models.Side)side).Price;
                        }
                    }
                }
                // The quote is passed on even when the new quote is null, so contingent models
                // always track the parent's quote.
                if (ContingentStop != null) {
                    ContingentStop.Quote = quote;
                }
                if (ContingentLimit != null) {
                    ContingentLimit.Quote = quote;
                }
            }
        }

        public OrderViewModel Derive(BridgeTraderOrderType orderType) {
            // Starts from the parameterless defaults of Limit and Sell before copying. Setting
            // OrderType afterwards replaces Sides for StopLoss but leaves the Limit sides in place
            // for TakeProfit.
            OrderViewModel result = new OrderViewModel();
            result.Instrument = Instrument;
            result.LotSizer = LotSizer;
            result.Amount = Amount;
            result.OrderLifetime = Models.OrderLifetime.GoodUntilCancel;
            result.OrderType = orderType;
            // A Sell parent yields a Close contingent, and any other parent side yields
            // Unspecified.
            result.Side = (Side == Models.Side.Sell) ? Models.Side.Close : Models.Side.Unspecified;

            if (Instrument != null) {
                // Worked cases: a Sell parent gets -1 for its stop and 1 for its take-profit, and
                // a Buy parent gets 1 for its stop and -1 for its take-profit. Without an
                // instrument no price is stored, so the derived model reads 0 and a later Quote
                // fills the price in.
                int offset = (orderType == BridgeTraderOrderType.StopLoss && Side == Models.Side.Sell) ||
                             (orderType == BridgeTraderOrderType.TakeProfit && Side == Models.Side.Buy)
                                 ? -1
                                 : 1;
                result.Price = Models.PriceUtils.Add(Instrument, Price, offset);
            }

            return result;
        }

        public OrderViewModel ToContingentStop() {
            return Derive(BridgeTraderOrderType.StopLoss);
        }

        public OrderViewModel ToContingentLimit() {
            return Derive(BridgeTraderOrderType.TakeProfit);
        }

        public Models.IPTOrder ToOrder() {
            // Only these six fields go into the order; the lifetime and the contingent models are
            // not passed to the builder.
            return Models.OrderFactory.ToBuilder(Instrument, Side, OrderType, Price, Amount, Account).Build();
        }
    }
}
