/*
 * Keeps an ordered list of quote rows for a prices panel, filters the instrument list by group,
 * and turns a row's user actions into events. PricesViewModel owns a private mutable collection
 * and shows it to others only through a read-only wrapper. Every insert, move and removal goes
 * through AddOrMove or Remove and is announced on QuoteViewModels_Changed with a
 * PriceViewModelArgs. QuoteViewModelFactory picks the row type by visiting the request's
 * instrument, and each QuoteViewModel keeps its Amount copied from its QuoteRequest. A row's Order
 * builds an order and raises Action_Performed, while Activate and Deactivate raise
 * Action_Activation.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Models;

namespace PTPresentation.ViewModels
{
    public class PricesViewModel : ViewModel, FormViewModel
    {
        /// <summary>
        /// Only this class changes the backing collection; others see it through QuoteViewModels.
        /// </summary>
        private MultithreadingObservableCollection<IQuoteViewModel> quoteViewModels = new MultithreadingObservableCollection<IQuoteViewModel>();

        public PricesViewModel()
        {
            // The read-only wrapper is a live view of quoteViewModels, so later inserts and moves
            // show through it without the property being set again.
            QuoteViewModels = new ReadOnlyObservableCollection<IQuoteViewModel>(quoteViewModels);
            // Instruments has not been stored yet at this point, so its getter returns null from
            // the store and FilterByGroup is first called with a null list.
            GroupFilter = InstrumentGroup.FX;
        }

        public ReadOnlyObservableCollection<IQuoteViewModel> QuoteViewModels
        {
            get
            {
                return (ReadOnlyObservableCollection<IQuoteViewModel>)GetValue("QuoteViewModels");
            }
            private set
            {
                SetValue("QuoteViewModels", value);
            }
        }

        public IList<Instrument> Instruments
        {
            get
            {
                return (IList<Instrument>) GetValue("Instruments");
            }
            set
            {
                SetValue("Instruments", value);
                // Instruments and GroupFilter each recompute FilteredInstruments with the other's
                // current value, so setting them in either order leaves the filtered list in step
                // with both.
                FilteredInstruments = InstrumentHelper.FilterByGroup(value, GroupFilter);
            }
        }

        /// <summary>
        /// Linear scan that returns the first row whose QuoteRequest is the same reference as
        /// request (== on interface types compares references), or null when none matches; each row
        /// is cast to QuoteViewModel as the loop visits it.
        /// </summary>
        public QuoteViewModel QuoteViewModelFor(IQuoteRequest request)
        {
            foreach(QuoteViewModel qvm in QuoteViewModels)
            {
                if(qvm.QuoteRequest == request)
                {
                    return qvm;
                }
            }

            return null;
        }

        public LotSizer LotSizer
        {
            get
            {
                return (LotSizer)GetValue("LotSizer");
            }
            set
            {
                SetValue("LotSizer", value);
            }
        }

        public bool IsNotCashTrader
        {
            get
            {
                return (bool)GetValue("IsNotCashTrader");
            }
            set
            {
                SetValue("IsNotCashTrader", value);
            }
        }

        public InstrumentGroup GroupFilter
        {
            get
            {
                return (InstrumentGroup) GetValue("GroupFilter");
            }
            set
            {
                SetValue("GroupFilter", value);
                FilteredInstruments = InstrumentHelper.FilterByGroup(this.Instruments, value);
            }
        }

        public IList<Instrument> FilteredInstruments
        {
            get
            {
                return (IList<Instrument>)GetValue("FilteredInstruments");
            }
            set
            {
                SetValue("FilteredInstruments", value);
            }
        }

        public bool IsExpanderExpanded
        {
            get
            {
                return (bool)GetValue("IsExpanderExpanded");
            }
            set
            {
                SetValue("IsExpanderExpanded", value);
            }
        }


        /// <summary>
        /// The new row is not put in the list here; callers pass it to Add or AddOrMove afterwards.
        /// </summary>
        public IQuoteViewModel CreateQuoteViewModelFor(IQuoteRequest request)
        {
            IQuoteViewModel ret = QuoteViewModelFactory.CreateFor(request);
            return (ret);
        }

        public void Add(IQuoteViewModel qvm)
        {
            // A negative index makes AddOrMove append at the end.
            AddOrMove(qvm, -1);
        }

        public void AddOrMove(IQuoteViewModel qvm, int index)
        {
            // A negative index means append, and a too-large index is clamped to Count, so Insert
            // never goes past the end.
            if (index < 0)
            {
                index = QuoteViewModels.Count;
            }
            else
            {
                index = Math.Min(index, QuoteViewModels.Count);
            }

            // A row already in the list is moved instead of inserted, so the same row never
            // appears twice.
            if (!QuoteViewModels.Contains(qvm))
            {
                quoteViewModels.Insert(index, qvm);
                Fire(qvm, PriceViewModelArgs.EventAction.Added);
            }
            else
            {
                // Move needs a target inside the list, so the index is clamped to Count - 1; with
                // three rows and the row at 0, AddOrMove(row, 10) gives index 3, then target 2,
                // moving it to the end.
                quoteViewModels.Move(QuoteViewModels.IndexOf(qvm), Math.Min(index, QuoteViewModels.Count - 1));
                Fire(qvm, PriceViewModelArgs.EventAction.Moved);
            }
        }

        public void Remove(IQuoteViewModel qvm)
        {
            // The event fires only when the row was present and actually removed.
            if (quoteViewModels.Remove(qvm))
            {
                Fire(qvm, PriceViewModelArgs.EventAction.Removed);
            }
        }

        public void Clear()
        {
            // Raises no QuoteViewModels_Changed event, unlike Remove.
            quoteViewModels.Clear();
        }

        public void Select(IQuoteViewModel qvm)
        {
            // Selection changes nothing in the list; it only tells listeners, and a null row is
            // ignored.
            if (qvm != null)
            {
                Fire(qvm, PriceViewModelArgs.EventAction.Selected);
            }
        }

        private void Fire(IQuoteViewModel qvm, PriceViewModelArgs.EventAction action)
        {
            // Skipped when nobody has subscribed.
            if (QuoteViewModels_Changed != null)
                QuoteViewModels_Changed(this, new PriceViewModelArgs(qvm, action));
        }

        public event EventHandler<PriceViewModelArgs> QuoteViewModels_Changed;
    }

    /// <summary>
    /// Event payload naming the affected row and what happened to it; PricesViewModel raises only
    /// Added, Moved, Removed and Selected.
    /// </summary>
    public class PriceViewModelArgs : EventArgs
    {
        public enum EventAction
        {
            Added,
            Removed,
            Selected,
            Moved,
            Updated
        }

        public PriceViewModelArgs(IQuoteViewModel m, EventAction action)
        {
            QuoteViewModel = m;
            Action = action;
        }

        public IQuoteViewModel QuoteViewModel { get; private set; }

        public EventAction Action { get; private set; }
    }

    /// <summary>
    /// One quote row: holds its request, latest quote and amount, and turns order and activation
    /// clicks into events for its subscribers.
    /// </summary>
    public class QuoteViewModel : ViewModel, IQuoteViewModel
    {
        public event EventHandler<OrderArgs> Action_Performed;
        public event EventHandler<ActivationArgs> Action_Activation;

        /// <summary>
        /// Seeds the store so these value-type getters have something to cast before anything else
        /// sets them.
        /// </summary>
        public QuoteViewModel()
        {
            OrderMode = OrderMode.SpiderOrNew;
            IsCustomer = false;
            IsChartMenuVisible = false;
        }

        public IQuoteRequest QuoteRequest
        {
            get
            {
                return (IQuoteRequest)GetValue("QuoteRequest");
            }
            set
            {
                SetValue("QuoteRequest", value);
                // Amount is not stored on its own; it is copied from the request here, and becomes
                // 0 when the request is cleared.
                SetValue("Amount",
                    (value != null ? value.Amount : 0));
            }
        }

        public virtual IQuote Quote
        {
            get
            {
                return (IQuote)GetValue("Quote");
            }
            set
            {
                SetValue("Quote", value);
            }
        }

        public UInt64 Amount
        {
            get
            {
                return (UInt64)GetValue("Amount");
            }
            set
            {
                // Changing Amount replaces the request through SetAmount, and the QuoteRequest
                // setter then writes the new Amount back into the store; the equality check skips
                // the rebuild when the value is unchanged.
                if (Amount != value)
                {
                    QuoteRequest = QuoteRequest.SetAmount(value);
                }
            }
        }

        public OrderMode OrderMode
        {
            get
            {
                return (OrderMode)GetValue("OrderMode");
            }
            set
            {
                SetValue("OrderMode", value);
            }
        }

        public bool IsCustomer
        {
            get
            {
                return (bool)GetValue("IsCustomer");
            }
            set
            {
                SetValue("IsCustomer", value);
            }
        }

        public bool IsChartMenuVisible
        {
            get
            {
                return (bool)GetValue("IsChartMenuVisible");
            }
            set
            {
                SetValue("IsChartMenuVisible", value);
            }
        }

        public void Order(Side side)
        {
            // Stop sides are sent as PeggedToMidrate orders, every other side as FIX.
            BridgeTraderInterfaces.BridgeTraderOrderType orderType =
                    (side == Side.BuyStop || side == Side.SellStop) ?
                            BridgeTraderInterfaces.BridgeTraderOrderType.PeggedToMidrate :
                            BridgeTraderInterfaces.BridgeTraderOrderType.FIX;

            IQuote quote = Quote;

            // Non-pegged orders are dropped without any event when no quote has arrived yet.
            if (quote != null || (orderType == BridgeTraderInterfaces.BridgeTraderOrderType.PeggedToMidrate))
            {
                // pegged orders should work without a valid quote
                double price = (quote != null) ? quote.Tick(side).Price : 0;
                // The price comes from the quote's tick for this side, or is 0 for a pegged order
                // with no quote; the amount is the row's current Amount.
                IPTOrder order = OrderFactory.ToBuilder(
                            QuoteRequest.Instrument,
                            side,
                            orderType,
                            price,
                            Amount).Build();
                // The built order goes only to Action_Performed subscribers.
                FireTrade(order);
            }
        }

        protected void FireTrade(IPTOrder order)
        {
            if (Action_Performed != null)
            {
                Action_Performed(this, new OrderArgs(order));
            }
        }

        //Activation is supposed to 'put up' our price on the pod
        public void Activate(Side side)
        {
            // Bid and Offer always pass this check; every other side needs a quote.
            if (Quote != null || side == Side.Bid || side == Side.Offer)
            {
                FireActivate(side);
            }
        }

        private void FireActivate(Side side)
        {
            if (Action_Activation != null)
            {
                Action_Activation(this, new ActivationArgs(QuoteViewModelAction.Activated, side));
            }
        }

        //Deactivation is supposed to 'take down' our price on the pod
        public void Deactivate(Side side)
        {
            // Same gate as Activate.
            if (Quote != null || side == Side.Bid || side == Side.Offer)
            {
                FireDeactivate(side);
            }
        }

        private void FireDeactivate(Side side)
        {
            if (Action_Activation != null)
            {
                Action_Activation(this, new ActivationArgs(QuoteViewModelAction.Deactivated, side));
            }
        }
    }

    public class OrderArgs : EventArgs
    {
        public OrderArgs(IPTOrder order)
        {
            Order = order;
        }

        public IPTOrder Order { get; private set; }
    }


    public class ActivationArgs : EventArgs
    {
        public ActivationArgs(QuoteViewModelAction action, Side side)
        {
            Action = action;
            Side = side;
        }

        public QuoteViewModelAction Action { get; private set; }

        public Side Side { get; private set; }
    }


    /// <summary>
    /// Chooses the row type by instrument kind; the private constructor and the throwing visit
    /// methods leave all the visiting to the nested Builder.
    /// </summary>
    public class QuoteViewModelFactory : InstrumentVisitor<IQuoteViewModel>
    {
        private QuoteViewModelFactory()
        {
        }

        /// <summary>
        /// Each call gets its own Builder carrying the request.
        /// </summary>
        public static IQuoteViewModel CreateFor(IQuoteRequest request)
        {
            Builder b = new Builder(request);
            return b.Build();
        }

        public IQuoteViewModel visit(FX visitee)
        {
            throw new NotSupportedException();
        }

        public IQuoteViewModel visit(CFD visitee)
        {
            throw new NotSupportedException();
        }

        public IQuoteViewModel visit<U>(Option<U> visitee) where U : Underlying
        {
            throw new NotSupportedException();
        }

        private class Builder : InstrumentVisitor<IQuoteViewModel>
        {
            private readonly IQuoteRequest request;

            public Builder(IQuoteRequest request)
            {
                this.request = request;
            }

            public IQuoteViewModel Build()
            {
                // Double dispatch: the instrument's accept calls back the visit overload for its
                // concrete kind, so FX and CFD get a plain QuoteViewModel and options get an
                // OptionQuoteViewModel.
                return request.Instrument.accept(this);
            }

            public IQuoteViewModel visit(FX visitee)
            {
                // Setting QuoteRequest in the initializer also fills Amount through its setter.
                return new QuoteViewModel()
                {
                    QuoteRequest = this.request
                };
            }

            public IQuoteViewModel visit(CFD visitee)
            {
                return new QuoteViewModel()
                {
                    QuoteRequest = this.request
                };
            }

            public IQuoteViewModel visit<U>(Option<U> visitee) where U : Underlying
            {
                return new OptionQuoteViewModel()
                {
                    QuoteRequest = request
                };
            }
        }

    }
}
