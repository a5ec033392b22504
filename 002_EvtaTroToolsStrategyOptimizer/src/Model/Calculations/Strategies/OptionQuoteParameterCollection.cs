/*
 * Holds option quotes for one symbol, fetched from the trader service and grouped by configured
 * tenor, along with the at-the-money index of each quote range. There are four sets: calls and
 * puts priced now, and calls and puts priced at a target date. The constructor reads the symbol's
 * configured tenors once and seeds every set with an empty entry per tenor. BuildPremiumList and
 * BuildTargetPremiumList then refill each tenor, overriding the underlying (and, for the target
 * sets, the option date) on the fetched ranges. They clear a tenor's lists before filling it and
 * again after a failure. Strategies read quotes back by strike through the Get*PremiumBidAsk
 * methods or through the read-only accessors.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using FxBPrices;
using FxBPricesInterfaces;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Logging;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
    public class OptionQuoteParameterCollection
    {
        /// <summary>
        /// Selects which premium list and ATM index list ResetPremiumLists clears for a tenor.
        /// </summary>
        private enum PremiumListType
        {
            Call,
            CallTarget,
            Put,
            PutTarget
        }

        private readonly IEvtaTroTraderService m_EvtaTroTraderService;
        private readonly string m_symbol;
        /// <summary>
        /// One entry per configured tenor, in the order the service returned them; both build
        /// methods iterate this list, so a tenor absent here is never fetched.
        /// </summary>
        private readonly List<PremiumTenorDate> m_configuredTenors = new List<PremiumTenorDate>();

        /// <summary>
        /// Lists priced with a null option date override, keyed by tenor.
        /// </summary>
        private readonly PremiumTenorList m_callsPremiumTenorList = new PremiumTenorList();
        private readonly PremiumTenorList m_putsPremiumTenorList = new PremiumTenorList();
        private readonly ATMIndexList m_callsAtTheMoneyIndexList = new ATMIndexList();
        private readonly ATMIndexList m_putsAtTheMoneyIndexList = new ATMIndexList();

        /// <summary>
        /// Same shape as the lists above, but filled by BuildTargetPremiumList with the option date
        /// overridden to the target date.
        /// </summary>
        private readonly PremiumTenorList m_callsTargetPremiumTenorList = new PremiumTenorList();
        private readonly PremiumTenorList m_putsTargetPremiumTenorList = new PremiumTenorList();
        private readonly ATMIndexList m_callsTargetAtTheMoneyIndexList = new ATMIndexList();
        private readonly ATMIndexList m_putsTargetAtTheMoneyIndexList = new ATMIndexList();

        public OptionQuoteParameterCollection(string symbol, IEvtaTroTraderService evtaTroTraderService)
        {
            m_EvtaTroTraderService = evtaTroTraderService;
            m_symbol = symbol;

            // Every tenor is added to all eight dictionaries, so later indexing by a configured
            // tenor finds an entry; a tenor repeated in the configuration makes Dictionary.Add
            // throw and the constructor fail.
            foreach (IPricesSettings ps in evtaTroTraderService.GetCurrentPrice(symbol).ConfiguredTenors)
            {
                m_configuredTenors.Add(new PremiumTenorDate(ps));
                string tenor = ps.Tenor;
                m_callsPremiumTenorList.Add(tenor);
                m_putsPremiumTenorList.Add(tenor);
                m_callsAtTheMoneyIndexList.Add(tenor);
                m_putsAtTheMoneyIndexList.Add(tenor);
                m_callsTargetPremiumTenorList.Add(tenor);
                m_putsTargetPremiumTenorList.Add(tenor);
                m_callsTargetAtTheMoneyIndexList.Add(tenor);
                m_putsTargetAtTheMoneyIndexList.Add(tenor);
            }
        }

        #region Public Accessors

        /// <summary>
        /// The accessor hands out the live List for a tenor, so a list read before a rebuild shows
        /// the rebuilt contents afterwards.
        /// </summary>
        public TenorListReadOnlyAccessor<List<PremiumBidAsk>> CallsPremiumTenorList
        {
            get { return m_callsPremiumTenorList.ReadOnlyListAccessor; }
        }

        public TenorListReadOnlyAccessor<List<PremiumBidAsk>> PutsPremiumTenorList
        {
            get { return m_putsPremiumTenorList.ReadOnlyListAccessor; }
        }

        /// <summary>
        /// Holds -1 for a tenor until a build finishes that tenor's range, and again after any
        /// failure that resets it.
        /// </summary>
        public TenorListReadOnlyAccessor<int> CallsAtTheMoneyIndexList
        {
            get { return m_callsAtTheMoneyIndexList.ReadOnlyListAccessor; }
        }

        public TenorListReadOnlyAccessor<int> PutsAtTheMoneyIndexList
        {
            get { return m_putsAtTheMoneyIndexList.ReadOnlyListAccessor; }
        }

        /// <summary>
        /// Returns an empty sequence, not an error, for any symbol other than the one given to the
        /// constructor; otherwise it returns the internal list itself.
        /// </summary>
        public IEnumerable<PremiumTenorDate> ConfiguredTenors(string symbol)
        {
            if (symbol != m_symbol)
                return new List<PremiumTenorDate>();
            return m_configuredTenors;
        }

        #endregion //Public Accessors

        /// <summary>
        /// Rebuilds the current-date lists for every tenor at the given underlying. A failure
        /// inside one side's fill resets only that side. A failure fetching either range reaches
        /// the outer catch, which resets both sides of the tenor, including calls already filled
        /// when the put fetch fails. Either way the loop moves on to the next tenor.
        /// </summary>
        public void BuildPremiumList(double underlying)
        {
            foreach (string tenor in m_configuredTenors.Select(t => t.Tenor))
            {
                try
                {
                    // Fetched before the inner try, so a failure here also skips the put fetch for
                    // this tenor.
                    IOptionQuoteRange callsQuoteRange = GetQuoteRange(
                        underlying, tenor, true);

                    try
                    {
                        // Clearing first makes a rebuild replace, rather than append to, the
                        // quotes from an earlier call.
                        ResetCallPremiumLists(tenor);
                        // Quote ranges are indexed from 1 to Count inclusive.
                        for (int i = 1; i <= callsQuoteRange.Count; ++i)
                        {
                            try
                            {
                                m_callsPremiumTenorList.AddPremiumBidAsk(tenor, callsQuoteRange[i], "BuildPremiumList");
                            }
                            catch (Exception ex)
                            {
                                // A bad single quote is logged and skipped; the rest of the range
                                // is still stored.
                                LoggingService.Instance.Log(ex.ToString());
                            }
                        }
                        // Set after the fill; if reading it throws, the catch below resets the
                        // tenor so the list and index end up empty and -1 together.
                        m_callsAtTheMoneyIndexList[tenor] = callsQuoteRange.AtTheMoneyIndex;
                    }
                    catch (Exception ex)
                    {
                        ResetCallPremiumLists(tenor);
                        LoggingService.Instance.Log(ex.ToString());
                    }

                    // Outside the inner try: a failure here is caught by the outer handler, which
                    // also clears the call data just built for this tenor.
                    IOptionQuoteRange putsQuoteRange = GetQuoteRange(
                        underlying, tenor, false);
                    try
                    {
                        ResetPutPremiumLists(tenor);
                        for (int i = 1; i <= putsQuoteRange.Count; ++i)
                        {
                            try
                            {
                                m_putsPremiumTenorList.AddPremiumBidAsk(tenor, putsQuoteRange[i], "BuildPremiumList");
                            }
                            catch (Exception ex)
                            {
                                LoggingService.Instance.Log(ex.ToString());
                            }
                        }
                        m_putsAtTheMoneyIndexList[tenor] = putsQuoteRange.AtTheMoneyIndex;
                    }
                    catch (Exception ex)
                    {
                        ResetPutPremiumLists(tenor);
                        LoggingService.Instance.Log(ex.ToString());
                    }
                }
                catch (Exception ex)
                {
                    ResetCallPremiumLists(tenor);
                    ResetPutPremiumLists(tenor);
                    LoggingService.Instance.Log(ex.ToString());
                }
            }
        }

        /// <summary>
        /// Same steps as BuildPremiumList, but into the target lists and with each range's option
        /// date overridden to targetDate.
        /// </summary>
        public void BuildTargetPremiumList(double underlying, DateTime targetDate)
        {
            foreach (string tenor in m_configuredTenors.Select(t => t.Tenor))
            {
                try
                {
                    IOptionQuoteRange callsQuoteRange = GetQuoteRange(
                        underlying, targetDate, tenor, true);

                    try
                    {
                        ResetCallTargetPremiumLists(tenor);
                        for (int i = 1; i <= callsQuoteRange.Count; ++i)
                        {
                            try
                            {
                                m_callsTargetPremiumTenorList.AddPremiumBidAsk(tenor, callsQuoteRange[i], "BuildTargetPremiumList");
                            }
                            catch (Exception ex)
                            {
                                LoggingService.Instance.Log(ex.ToString());
                            }
                        }
                        m_callsTargetAtTheMoneyIndexList[tenor] = callsQuoteRange.AtTheMoneyIndex;
                    }
                    catch (Exception ex)
                    {
                        ResetCallTargetPremiumLists(tenor);
                        LoggingService.Instance.Log(ex.ToString());
                    }

                    IOptionQuoteRange putsQuoteRange = GetQuoteRange(
                        underlying, targetDate, tenor, false);
                    try
                    {
                        ResetPutsTargetPremiumLists(tenor);
                        for (int i = 1; i <= putsQuoteRange.Count; ++i)
                        {
                            try
                            {
                                m_putsTargetPremiumTenorList.AddPremiumBidAsk(tenor, putsQuoteRange[i], "BuildTargetPremiumList");
                            }
                            catch (Exception ex)
                            {
                                LoggingService.Instance.Log(ex.ToString());
                            }
                        }
                        m_putsTargetAtTheMoneyIndexList[tenor] = putsQuoteRange.AtTheMoneyIndex;
                    }
                    catch (Exception ex)
                    {
                        ResetPutsTargetPremiumLists(tenor);
                        LoggingService.Instance.Log(ex.ToString());
                    }
                }
                catch (Exception ex)
                {
                    ResetCallTargetPremiumLists(tenor);
                    ResetPutsTargetPremiumLists(tenor);
                    LoggingService.Instance.Log(ex.ToString());
                }
            }
        }

        /// <summary>
        /// Returns the quote whose strike matches within the tolerance used by GetClosestBidAsk, or
        /// PremiumBidAsk.Zero.
        /// </summary>
        public PremiumBidAsk GetCallsPremiumBidAsk(double strike, string Tenor)
        {
            return m_callsPremiumTenorList.GetClosestBidAsk(strike, Tenor);
        }

        public PremiumBidAsk GetPutsPremiumBidAsk(double strike, string Tenor)
        {
            return m_putsPremiumTenorList.GetClosestBidAsk(strike, Tenor);
        }

        /// <summary>
        /// Reads the lists filled by BuildTargetPremiumList; before that call every tenor's list is
        /// empty and this gives Zero.
        /// </summary>
        public PremiumBidAsk GetCallsTargetPremiumBidAsk(double strike, string Tenor)
        {
            return m_callsTargetPremiumTenorList.GetClosestBidAsk(strike, Tenor);
        }

        public PremiumBidAsk GetPutsTargetPremiumBidAsk(double strike, string Tenor)
        {
            return m_putsTargetPremiumTenorList.GetClosestBidAsk(strike, Tenor);
        }

        /// <summary>
        /// Current-date ranges pass a null option date override.
        /// </summary>
        private IOptionQuoteRange GetQuoteRange(double underlying, string tenor, bool isCall)
        {
            return GetQuoteRange(underlying, null, tenor, isCall);
        }

        private IOptionQuoteRange GetQuoteRange(double underlying, DateTime? optionDate, string tenor, bool isCall)
        {
            // The service returns the interface, but the overrides exist only on
            // COptionQuoteRange, so the cast throws InvalidCastException for any other
            // implementation; the build methods catch it and reset the tenor.
            IOptionQuoteRange result = m_EvtaTroTraderService.GetOptionQuoteRange(m_symbol, tenor,
                isCall ? fxbOptionType.fxbCall : fxbOptionType.fxbPut);
            COptionQuoteRange optionQuoteRange = (COptionQuoteRange)result;
            // Both overrides are set on the range before the build methods read its quotes and
            // at-the-money index.
            optionQuoteRange.OverrideUnderlying = underlying;
            optionQuoteRange.OverrideDateOfOption = optionDate;

            return result;
        }

        private void ResetCallPremiumLists(string tenor)
        {
            ResetPremiumLists(tenor, PremiumListType.Call);
        }

        private void ResetPutPremiumLists(string tenor)
        {
            ResetPremiumLists(tenor, PremiumListType.Put);
        }

        private void ResetCallTargetPremiumLists(string tenor)
        {
            ResetPremiumLists(tenor, PremiumListType.CallTarget);
        }

        private void ResetPutsTargetPremiumLists(string tenor)
        {
            ResetPremiumLists(tenor, PremiumListType.PutTarget);
        }

        /// <summary>
        /// Clears one tenor's premium list and sets its ATM index back to -1; the default branch is
        /// reached only by a value outside the four enum members.
        /// </summary>
        private void ResetPremiumLists(string tenor, PremiumListType listType)
        {
            PremiumTenorList premiumList;
            ATMIndexList atmList;

            switch (listType)
            {
                case PremiumListType.Call:
                    premiumList = m_callsPremiumTenorList;
                    atmList = m_callsAtTheMoneyIndexList;
                    break;
                case PremiumListType.CallTarget:
                    premiumList = m_callsTargetPremiumTenorList;
                    atmList = m_callsTargetAtTheMoneyIndexList;
                    break;
                case PremiumListType.Put:
                    premiumList = m_putsPremiumTenorList;
                    atmList = m_putsAtTheMoneyIndexList;
                    break;
                case PremiumListType.PutTarget:
                    premiumList = m_putsTargetPremiumTenorList;
                    atmList = m_putsTargetAtTheMoneyIndexList;
                    break;
                default:
                    throw new ArgumentException("Unsuported premium list type: " + listType);
            }

            premiumList.Reset(tenor);
            atmList.Reset(tenor);
        }

        /// <summary>
        /// Base for the per-tenor dictionaries: Add seeds a tenor with DefaultValue and throws for
        /// a tenor already present, and Reset returns an entry to its empty state.
        /// </summary>
        private abstract class ListByTenor<TValue>
        {
            protected readonly Dictionary<string, TValue> m_internalList = new Dictionary<string, TValue>();

            protected abstract TValue DefaultValue { get; }

            public abstract void Reset(string tenor);

            public void Add(string tenor)
            {
                m_internalList.Add(tenor, DefaultValue);
            }

            private TenorListReadOnlyAccessor<TValue> m_readOnlyAccessor;
            /// <summary>
            /// Created on first use and reused; it wraps the same dictionary, so it reflects every
            /// later change.
            /// </summary>
            public TenorListReadOnlyAccessor<TValue> ReadOnlyListAccessor
            {
                get
                {
                    if (m_readOnlyAccessor == null)
                    {
                        m_readOnlyAccessor = new TenorListReadOnlyAccessor<TValue>(m_internalList);
                    }
                    return m_readOnlyAccessor;
                }
            }
        }

        /// <summary>
        /// Maps each tenor to the at-the-money index of its last built range, with -1 meaning none;
        /// only a setter is exposed here, and reads go through the accessor.
        /// </summary>
        private class ATMIndexList : ListByTenor<int>
        {
            protected override int DefaultValue
            {
                get { return -1; }
            }

            public int this[string tenor]
            {
                set { m_internalList[tenor] = value; }
            }

            public override void Reset(string tenor)
            {
                this[tenor] = -1;
            }
        }

        private class PremiumTenorList : ListByTenor<List<PremiumBidAsk>>
        {
            protected override List<PremiumBidAsk> DefaultValue
            {
                // Returns a new List on each read, so every tenor added gets its own list instead
                // of sharing one.
                get { return new List<PremiumBidAsk>(); }
            }

            public override void Reset(string tenor)
            {
                // Clears in place rather than replacing the List, so a reference taken from the
                // accessor still points at the tenor's current quotes; throws KeyNotFoundException
                // for a tenor never added.
                m_internalList[tenor].Clear();
            }

            public int QuoteCount(string tenor)
            {
                return m_internalList[tenor].Count;
            }

            public void AddPremiumBidAsk(string tenor, IOptionQuote quote, string callerName)
            {
                // The cast is needed for SettingsFeedUsed, whose values are only logged below.
                COptionQuote internalQuote = (COptionQuote)quote;

                //Get Data for logging.
                DateTime dateOfOption = quote.DateOfOption;
                string symbol = quote.SymbolLongName;
                string optionType = quote.OptionType.ToString();
                DateTime expiration = quote.ExpirationDate;
                double strike = quote.StrikePrice;
                double bid = quote.PriceData(PriceValueTypes.Bid);
                int bidModel = internalQuote.SettingsFeedUsed(PriceValueTypes.Bid);
                double ask = quote.PriceData(PriceValueTypes.Ask);
                int askModel = internalQuote.SettingsFeedUsed(PriceValueTypes.Ask);

                //Log and early out if quote status is bad.
                if (quote.Status() == PriceDataStatus.NoData)
                {
                    // Only NoData is rejected; a quote with any other overall status is stored,
                    // and PremiumBidAsk keeps NaN for a side whose own status is not Good.
                    LoggingService.Instance.Log(
                        string.Format("{0}: {1} Option Data Not Available (symbol {2}, bidmodel {3}, ",
                            callerName, optionType, symbol, bidModel) +
                        string.Format("askmodel {0}, optiondate {1}, expiration {2}, ",
                            askModel, dateOfOption, expiration) +
                        string.Format("tenor {0}, strike {1}, bid {2}, ask {3})",
                            tenor, strike, bid, ask));

                    return;
                }

                //Store the premiumBidAsk content.
                PremiumBidAsk premiumBidAsk = new PremiumBidAsk(quote);
                // Appended in range order; GetClosestBidAsk scans the whole list and does not rely
                // on any sorting.
                m_internalList[tenor].Add(premiumBidAsk);
            }

            /// <summary>
            /// Linear scan for the smallest absolute strike distance; the strikes lie on a 6-decimal
            /// grid, so a request the list does not hold (beyond its ends, e.g. at a far target)
            /// gives Zero, which the strategies take as "no quote".
            /// </summary>
            public PremiumBidAsk GetClosestBidAsk(double requestedStrike, string Tenor)
            {
                List<PremiumBidAsk> premiumsByTenor;
                if ((string.IsNullOrEmpty(Tenor))
                    || !m_internalList
                        .TryGetValue(Tenor, out premiumsByTenor)
                    || premiumsByTenor.Count < 1)
                    return PremiumBidAsk.Zero;

                // Starts with the first quote as the best match; the strict comparison below keeps
                // the earlier quote when two are equally close.
                int premiumsIndex = 0;
                double previousDelta = Math.Abs(requestedStrike - premiumsByTenor[0].Strike);

                for (int j = 1; j < premiumsByTenor.Count; ++j)
                {
                    double currentDelta = Math.Abs(requestedStrike - premiumsByTenor[j].Strike);
                    if (previousDelta > currentDelta)
                    {
                        previousDelta = currentDelta;
                        premiumsIndex = j;
                    }
                }

                // Example: with strikes 1.10 and 1.11, a request of 1.105 gives both deltas 0.005,
                // keeps index 0, and returns Zero because 0.005 exceeds 0.0000005; a request of
                // 1.1100002 gives delta 0.0000002 and returns the 1.11 quote.
                return previousDelta < 0.0000005 ? premiumsByTenor[premiumsIndex] : PremiumBidAsk.Zero;
            }
        }

        /// <summary>
        /// Exposes lookup by tenor only; unlike GetClosestBidAsk, an unknown tenor throws
        /// KeyNotFoundException.
        /// </summary>
        public class TenorListReadOnlyAccessor<TValue>
        {
            private readonly Dictionary<string, TValue> m_owner;

            public TenorListReadOnlyAccessor(Dictionary<string, TValue> owner)
            {
                m_owner = owner;
            }

            public TValue this[string tenor]
            {
                get { return m_owner[tenor]; }
            }
        }
    }
}
