/*
 * Describes orders and how they are built. BaseOrder holds an order's settable fields, Order<I>
 * re-exposes Instrument and Quote with the instrument's own type, and DerivativeOrder<I> adds
 * option side and strike. OrderFactory.ToBuilder seeds a private Builder from an instrument, a
 * quote or an existing order; Builder.Build calls the instrument's accept, so the visit for FX,
 * CFD or option picks the concrete order class. OrderConfirmation records one result for an order,
 * and OrderUtils maps a response reason to a response code.
 */
using BridgeTraderInterfaces;
using EvtaTro.ProTrader.Model.Interfaces;
using System;
using System.Linq;

namespace Models
{
    /// <summary>
    /// The constructor sets every field, and each can be changed later through its setter except
    /// ForceShowTicket, which has no setter.
    /// </summary>
    public abstract class BaseOrder : IPTOrder
    {
        private string id;
        private Instrument instrument;
        private Side side;
        private BridgeTraderOrderType orderType;
        private double price;
        private UInt64 amount;
        private string account;
        private bool forceShowTicket=false;

        public BaseOrder(string id, Instrument instrument, Side side, BridgeTraderOrderType orderType, double price, UInt64 amount, string account, bool forceShowTicket)
        {
            this.id = id;
            this.instrument = instrument;
            this.side = side;
            this.orderType = orderType;
            this.price = price;
            this.amount = amount;
            this.account = account;
            this.forceShowTicket = forceShowTicket;
        }

        public String ID
        {
            get
            {
                return id;
            }

            set
            {
                id = value;
            }
        }

        public Instrument Instrument
        {
            get
            {
                return instrument;
            }

            set
            {
                instrument = value;
            }
        }

        public Side Side
        {
            get
            {
                return side;
            }

            set
            {
                side = value;
            }
        }

        public BridgeTraderOrderType OrderType
        {
            get
            {
                return orderType;
            }

            set
            {
                orderType = value;
            }
        }

        public double Price
        {
            get
            {
                return price;
            }

            set
            {
                price = value;
            }
        }

        public UInt64 Amount
        {
            get
            {
                return amount;
            }

            set
            {
                amount = value;
            }
        }

        public string Account
        {
            get
            {
                return account;
            }

            set
            {
                account = value;
            }
        }

        /// <summary>
        /// Not set by the constructor; the factory's Builder assigns it right after construction.
        /// </summary>
        public IQuote Quote { get; set; }
        public bool ForceShowTicket
        {
            get
            {
                return forceShowTicket;
            }
        }
    }

    /// <summary>
    /// The typed getters cast the base values. A Quote set through the base to a quote of another
    /// type makes the typed Quote getter throw InvalidCastException; null passes the cast.
    /// </summary>
    public class Order<I> : BaseOrder where I : Instrument
    {
        public Order(String id, I instrument, Side side, BridgeTraderOrderType orderType, double price, UInt64 amount, string account, bool forceShowTicket)
            : base(id, instrument, side, orderType, price, amount, account, forceShowTicket)
        {
        }

        public new I Instrument
        {
            get
            {
                return (I)base.Instrument;
            }

            set
            {
                base.Instrument = value;
            }
        }

        public new Quote<I> Quote
        {
            get
            {
                return (Quote<I>)base.Quote;
            }

            set
            {
                base.Quote = value;
            }
        }
    }

    public class DerivativeOrder<I> : Order<I>, IDerivativeOrder where I : Derivative
    {
        /// <summary>
        /// Option side and strike are fixed at construction; the other fields stay settable through
        /// BaseOrder.
        /// </summary>
        public DerivativeOrder(String id, I instrument, Side side, BridgeTraderOrderType orderType, double price, UInt64 amount, string account, BridgeTraderOptionType optionSide, double strike, bool forceShowTicket)
            : base(id, instrument, side, orderType, price, amount, account, forceShowTicket)
        {
            OptionSide = optionSide;
            Strike = strike;
        }

        public BridgeTraderOptionType OptionSide { get; private set; }
        public Double Strike { get; private set; }
    }

    /// <summary>
    /// Immutable record of one response for an order, including the fill price and time.
    /// </summary>
    public class OrderConfirmation
    {
        public OrderConfirmation(IPTOrder order, String confirmation, ResponseCode responseCode, ResponseReason responseReason, OrderStatus orderStatus, double fillPrice, DateTime time)
        {
            Order = order;
            Confirmation = confirmation;
            ResponseCode = responseCode;
            ResponseReason = responseReason;
            OrderStatus = orderStatus;
            FillPrice = fillPrice;
            Time = time;
        }

        public String Confirmation { get; private set; }
        public IPTOrder Order { get; private set; }
        public ResponseCode ResponseCode { get; private set; }
        public ResponseReason ResponseReason { get; private set; }
        public OrderStatus OrderStatus { get; private set; }
        public double FillPrice { get; private set; }
        public DateTime Time { get; private set; }
    }

    public class OrderUtils
    {
        private OrderUtils()
        { }

        /// <summary>
        /// Fail maps to Error and Success to OK; every other reason is treated as Reject.
        /// </summary>
        public static ResponseCode ToResponseCode(ResponseReason reason)
        {
            switch (reason)
            {
                case ResponseReason.Fail:
                    return ResponseCode.Error;
                case ResponseReason.Success:
                    return ResponseCode.OK;
                default:
                    return ResponseCode.Reject;
            }
        }
    }

    public class OrderFactory
    {
        private OrderFactory()
        { }

        public static IOrderBuilder ToBuilder(Instrument instrument, Side side, BridgeTraderInterfaces.BridgeTraderOrderType orderType, double price, ulong amount)
        {
            // Same as the overload below, with no account.
            return ToBuilder(instrument, side, orderType, price, amount, null);
        }

        public static IOrderBuilder ToBuilder(Instrument instrument, Side side, BridgeTraderInterfaces.BridgeTraderOrderType orderType, double price, ulong amount, string account)
        {
            // Checked here so that a null instrument fails before any Builder exists; the order's
            // ID is left as the builder's new Guid.
            if (instrument == null)
            {
                throw new InvalidOperationException("Instrument cannot be null");
            }

            return new Builder(instrument).Side(side).OrderType(orderType).Price(price).Amount(amount).Account(account);
        }

        public static IOrderBuilder ToBuilder(IQuote quote, Side side, BridgeTraderInterfaces.BridgeTraderOrderType orderType)
        {
            if (quote == null)
            {
                throw new InvalidOperationException("Quote cannot be null");
            }

            // Price is the quote's tick for the given side, and amount is the quote's amount. The
            // quote itself is not stored, so the built order's Quote stays null unless Quote is
            // called on the builder.
            return new Builder(quote.Request.Instrument).Side(side).OrderType(orderType).Price(quote.Tick(side).Price).Amount(quote.Amount);
        }

        // Creates a builder from an existing order (so we can update price, amount, etc)
        public static IOrderBuilder ToBuilder(IPTOrder order)
        {
            // Copies every field, including ID and Quote, so the rebuilt order keeps the same ID.
            // Option side and strike are copied only for derivative orders; otherwise they keep
            // their defaults.
            var builder = new Builder(order.Instrument).Account(order.Account).Amount(order.Amount).ID(order.ID).OrderType(order.OrderType).Price(order.Price).Quote(order.Quote).Side(order.Side);
            builder.ForceShowTicket(order.ForceShowTicket);
            if (order is IDerivativeOrder)
            {
                builder.OptionSide(((IDerivativeOrder)order).OptionSide);
                builder.Strike(((IDerivativeOrder)order).Strike);
            }
            return builder;
        }

        private class Builder : InstrumentVisitor<IPTOrder>, IOrderBuilder
        {
            /// <summary>
            /// Each builder starts with a new Guid as its ID, and calling ID replaces it.
            /// </summary>
            private String id = Guid.NewGuid().ToString();
            private readonly Instrument instrument;
            private Side side;
            private BridgeTraderOrderType orderType;
            private double price;
            private UInt64 amount;
            private string account;
            private IQuote sourceQuote;
            private BridgeTraderOptionType optionSide;
            private double strike;
            private bool forceShowTicket;

            /// <summary>
            /// The instrument is fixed for the builder's life; all other fields keep their defaults
            /// until set.
            /// </summary>
            public Builder(Instrument instrument)
            {
                this.instrument = instrument;
            }

            /// <summary>
            /// Each setter returns the same builder, so calls can be chained in any order before
            /// Build.
            /// </summary>
            public IOrderBuilder ID(string value)
            {
                id = value;
                return this;
            }

            public IOrderBuilder Side(Side value)
            {
                side = value;
                return this;
            }

            public IOrderBuilder OrderType(BridgeTraderOrderType value)
            {
                orderType = value;
                return this;
            }

            public IOrderBuilder Price(double value)
            {
                price = value;
                return this;
            }

            public IOrderBuilder Amount(UInt64 value)
            {
                amount = value;
                return this;
            }

            public IOrderBuilder Account(string value)
            {
                account = value;
                return this;
            }

            public IOrderBuilder Quote(IQuote value)
            {
                sourceQuote = value;
                return this;
            }

            public IOrderBuilder OptionSide(BridgeTraderOptionType value)
            {
                optionSide = value;
                return this;
            }

            public IOrderBuilder Strike(Double value)
            {
                strike = value;
                return this;
            }

            public IOrderBuilder ForceShowTicket(bool value)
            {
                forceShowTicket = value;
                return this;
            }

            public IPTOrder Build()
            {
                // Dispatches on the instrument's runtime type, so one builder yields Order<FX>,
                // Order<CFD> or an option order.
                return instrument.accept(this);
            }

            public IPTOrder visit(FX visitee)
            {
                // sourceQuote must be null or a Quote<FX>; any other quote throws
                // InvalidCastException here.
                return new Order<FX>(id, visitee, side, orderType, price, amount, account, forceShowTicket) { Quote = (Quote<FX>)sourceQuote };
            }

            public IPTOrder visit(CFD visitee)
            {
                return new Order<CFD>(id, visitee, side, orderType, price, amount, account, forceShowTicket) { Quote = (Quote<CFD>)sourceQuote };
            }

            public IPTOrder visit<U>(Option<U> visitee) where U : Underlying
            {
                // Both paths set forceShowTicket to true, whatever value ForceShowTicket was
                // given.
                if (visitee.IsCashOrder)
                {
                    // Looks up a cash instrument whose ID equals the option's, ignoring case; if
                    // none is found, Build returns null rather than an order. For example, an FX
                    // option with ID EU resolves to the FX instrument with ID EU when that
                    // instrument is in CashInstrumentList.
                    var instrument = Models.Instrument.CashInstrumentList.Find(inst => inst.ID.Equals(visitee.ID, StringComparison.OrdinalIgnoreCase));
                    if (instrument == null)
                    {
                        return null;
                    }

                    // The cast expects an FX_OPTION's cash counterpart to be an FX and any other
                    // option's to be a CFD; a list entry of the other class throws
                    // InvalidCastException.
                    if (visitee.InstrumentType == InstrumentType.FX_OPTION)
                    {
                        return new Order<FX>(id, (FX)instrument, side, orderType, price, amount, account, true) { Quote = (Quote<FX>)sourceQuote };
                    }
                    return new Order<CFD>(id, (CFD)instrument, side, orderType, price, amount, account, true) { Quote = (Quote<CFD>)sourceQuote };
                }
                else
                {
                    // Non-cash options become a DerivativeOrder carrying the builder's option side
                    // and strike, with the quote cast to the option's own quote type.
                    return new DerivativeOrder<Option<U>>(id, visitee, side, orderType, price, amount, account, optionSide, strike, true) { Quote = (Quote<Option<U>>)sourceQuote };
                }
            }
        }
    }
}
