/*
 * Values the selected symbol's positions over a grid of underlying prices. CalculateRisk builds
 * and sorts the grid, prepares the order lists used for margin, and queues one thread-pool work
 * item per grid point. Each work item runs CalculateScenario on its own RiskScenarioState, stores
 * the result in the shared RiskCalculatorState and counts down that state's pending total.
 * EndProcessing blocks the calling thread until the count reaches zero. It then adds each stored
 * result into the scenario container by index and derives per-point increments and dollar delta.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

using EvtaTro.Tools.Common.Calculations;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.RiskManager.Model.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;
using EvtaTro.Tools.RiskManager.Model.Data.Scenario;
using EvtaTro.Tools.RiskManager.View.Data;
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.UI.Controls.Settings;
using EvtaTro.Tools.Common.Services.FxPricesSettings;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Logging;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Utils
{
    public class RiskCalculator
    {
        private readonly IRiskManagerInfoProvider m_Info;
        private readonly IEvtaTroTraderService m_Service;
        private readonly PositionsCalculator m_PositionCalculator;
        private readonly ILanguageService m_LanguageService;

        /// <summary>
        /// Replaced on every CalculateRisk call, which then reads its center, increment, decimals,
        /// last price and run date; it is null until the first call.
        /// </summary>
        internal NearByCalculator Calculator { get; private set; }

        public RiskCalculator(IRiskManagerInfoProvider info, PositionsCalculator calculator, IEvtaTroTraderService service, ILanguageService LanguageService)
        {
            m_Info = info;
            m_Service = service;
            m_PositionCalculator = calculator;
            m_LanguageService = LanguageService;
        }

        /// <summary>
        /// Lays the scenario underlyings around the calculator's center, adds points at the position
        /// strikes (kept in ascending order), then values a clone of the positions per scenario on the
        /// thread pool and merges the results.
        /// </summary>
        public void CalculateRisk()
        {
            // The benchmarker is handed down to every work item so each stage can open its own
            // named benchmarking section.
            var bm = m_Service.GetDebugBenchmarker();
            var scenarios = m_Info.Scenarios;
            var symbol = m_Info.SelectedHeaderSymbol.Symbol;
            Calculator = m_Info.GetCalculator();

            // Reset runs before the grid is rebuilt; indices 0 to InitialScenarioCount - 1 are
            // then written directly.
            scenarios.Reset();
            for (int i = 0; i < scenarios.InitialScenarioCount; i++)
            {
                // Each index becomes one grid point built from the pricing increment and the
                // center rounded to the calculator's decimal places; the grid size is passed along
                // with the index.
                scenarios.Underlying[i] = OptionQuoteHelper.GetUnderlying(i, Calculator.PricingIncrement, Math.Round(Calculator.Center, Calculator.DecimalPlaces), scenarios.InitialScenarioCount);
            }
            // When actual positions are excluded, an empty array is used instead, so they give no
            // strike points, orders or clones.
            var actual = m_Info.IncludeActual ? m_Info.Positions.Actual : new Position[0];
            // Simulated rows with a null or empty Symbol are dropped before any other use, so
            // blank slots add no strikes, orders or scenario copies.
            var simulated = m_Info.IncludeSimulated ? m_Info.Positions.Simulated.Where(p => !string.IsNullOrEmpty(p.Symbol)).ToArray() : new Position[0];
            // Strike points are added only after the initial grid exists, because
            // AddStrikePointsForPositions uses that grid's minimum and maximum as bounds.
            AddStrikePointsForPositions(actual.Concat(simulated).ToArray(), Calculator.DecimalPlaces, Calculator.PricingIncrement);
            // Sorting after the strike points are appended keeps the grid ascending, which the
            // per-index results and the neighbour differences in SetIncrementsForScenario rely on.
            scenarios.Underlying.Sort();

            // Orders are keyed by order number so that ClonePositions can pair each actual clone
            // with its order. When margins are hidden the dictionary is empty rather than null, so
            // clones are still made, just without orders.
            var actualOrders = m_Info.RequiredMarginVisible ? GetIOrderOpenList(actual, bm) : new Dictionary<int, IOrderOpen>();
            // Null when margins are hidden; CalculateRequiredMargin skips any side whose order
            // list is null.
            var newOrders = m_Info.RequiredMarginVisible
                ? new ArrayList(simulated.Select(m_PositionCalculator.CreateOpenOrderFromPosition).Where(o => o != null).ToList()) : null;
            // The pending count is the grid size after strike points were added, which matches the
            // number of work items queued below.
            var state = new RiskCalculatorState(scenarios.Underlying.Count, m_Info.BaseAccount, Calculator.Last,
                m_Service.GetConversionLast(symbol, m_Service.BaseCurrency, Calculator.RunDate), m_Service.GetSAMDataContractSize(symbol),
                newOrders, m_Info.RequiredMarginVisible ? new ArrayList(actualOrders.Values) : null, m_Info.HeaderDate);

            for (int i = 0; i < scenarios.Underlying.Count; i++)
            {
                // Each work item receives its own lists built by CopyPosition and ClonePositions,
                // since concurrent work items each run CalculatePosition over their positions at a
                // different underlying.
                var scenario = new RiskScenarioState(i, scenarios.Underlying[i], simulated.Select(p => m_PositionCalculator.CopyPosition(p, null)).ToList(),
                    ClonePositions(actual, actualOrders, bm), symbol);
                // The array order (scenario, state, benchmarker) must match the unpacking in
                // CalculateScenarioCB.
                ThreadPool.QueueUserWorkItem(CalculateScenarioCB, new object[] { scenario, state, bm });
            }
            // Blocks until every queued work item has counted down, then merges the results into
            // scenarios.
            state.EndProcessing(scenarios);
        }

        #region Protected
        /// <summary>
        /// Wraps the single state in a one-element array and reuses the collection overload.
        /// </summary>
        private static void GetScenarioRiskSums(Position total, Position actual, Position simulated, RiskScenarioState state)
        {
            GetScenarioRiskSums(total, actual, simulated, new RiskScenarioState[] { state });
        }

        // Calculates the sum for multiple steps and has a small performance benefit over calling the above function in a loop.
        private static void GetScenarioRiskSums(Position total, Position actual, Position simulated, IEnumerable<RiskScenarioState> stateCollection)
        {
            foreach (var state in stateCollection)
            {
                AddScenarioValues(total, state.CombinedTotal);
                AddScenarioValues(actual, state.ActualTotal);
                AddScenarioValues(simulated, state.SimulatedTotal);
            }
        }

        /// <summary>
        /// RequiredMargin is added explicitly here, on top of whatever AddPositionValues sums.
        /// </summary>
        private static void AddScenarioValues(Position total, Position pos)
        {
            PositionsCalculator.AddPositionValues(total, pos);
            total.RequiredMargin += pos.RequiredMargin;
        }

        private void CalculateScenarioCB(object state)
        {
            object[] arr = (object[])state;
            // The state is taken outside the try so the countdown at the end can still run when
            // the scenario throws.
            RiskCalculatorState staticState = arr[1] as RiskCalculatorState;

            try
            {
                var riskScenario = arr[0] as RiskScenarioState;
                var bm = arr[2] as ProTrader.Model.Interfaces.IBenchmarker;

                CalculateScenario(riskScenario, staticState, bm);

                // The result is stored only after a successful calculation. A failed scenario
                // leaves no entry, so EndProcessing neither clears nor fills that index.
                staticState.SetRiskScenario(riskScenario);
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log("Error in CalculateScenarioCB: " + ex.ToString());
            }

            // Runs on success and failure alike, so EndProcessing stops waiting even when some
            // scenarios threw.
            staticState.DecrementCalculationCount();
        }

        /// <summary>
        /// Positions are valued into local totals first, and margin is written straight into the
        /// scenario totals. SetScenarioValues then copies the values across without touching
        /// RequiredMargin, and finally the combined total is summed. Each stage has its own
        /// benchmarking section, disposed even if the stage throws.
        /// </summary>
        private void CalculateScenario(RiskScenarioState scenarioState, RiskCalculatorState staticState, 
            ProTrader.Model.Interfaces.IBenchmarker bm)
        {
            var actualTotal = new Position();
            var simulatedTotal = new Position();

            var benchmarkingSection = m_Service.CreateBenchmarkingSection(bm, "positioncalcforscenario");
            try
            {
                CalculatePositions(scenarioState.Underlying, scenarioState.Actual, actualTotal, scenarioState.Simulated, simulatedTotal, staticState.CalculationDate, bm);
            }
            finally
            {
                if (benchmarkingSection != null) benchmarkingSection.Dispose();
            }

            if (m_Info.RequiredMarginVisible)
            {
                benchmarkingSection = m_Service.CreateBenchmarkingSection(bm, "calculatemargins");
                try
                {
                    CalculateRequiredMargin(staticState.Account, scenarioState.ActualTotal, scenarioState.SimulatedTotal, scenarioState.CombinedTotal, scenarioState.Underlying, bm, staticState.NewOrderList, staticState.ActualOrderList);
                }
                finally
                {
                    if (benchmarkingSection != null) benchmarkingSection.Dispose();
                }
            }

            benchmarkingSection = m_Service.CreateBenchmarkingSection(bm, "setscenariovals");
            try
            {
                SetScenarioValues(scenarioState.ActualTotal, actualTotal);
                SetScenarioValues(scenarioState.SimulatedTotal, simulatedTotal);
            }
            finally
            {
                if (benchmarkingSection != null) benchmarkingSection.Dispose();
            }

            benchmarkingSection = m_Service.CreateBenchmarkingSection(bm, "setscenariototals");
            try
            {
                SetScenarioTotalValues(scenarioState.CombinedTotal, scenarioState.ActualTotal, scenarioState.SimulatedTotal);
            }
            finally
            {
                if (benchmarkingSection != null) benchmarkingSection.Dispose();
            }
        }

        /// <summary>
        /// min and max are read once, before any strike is added, so every strike point is bounded
        /// by the initial grid's range; positions with a strike of zero or below add nothing.
        /// </summary>
        private void AddStrikePointsForPositions(Position[] positions, int digits, double increment)
        {
            var min = m_Info.Scenarios.Underlying.Min();
            var max = m_Info.Scenarios.Underlying.Max();

            foreach (var pos in positions)
            {
                var nextStrike = pos.Strike;
                if (nextStrike > 0)
                {
                    OptionQuoteHelper.AddStrikePoints(m_Info.Scenarios.Underlying, nextStrike, digits, m_Info.Scenarios.AddScenario, increment, min, max, m_Info.DoubleFormat);
                }
            }
        }

        /// <summary>
        /// Both totals are zeroed even when their side is excluded, so an excluded side contributes
        /// zeros to the combined total.
        /// </summary>
        private void CalculatePositions(double underlying, Position[] actual, Position actualTotal, Position[] simulated, Position simulatedTotal, DateTime runDate,
            ProTrader.Model.Interfaces.IBenchmarker bm)
        {
            PositionClearer.SetZerosForTotalPosition(actualTotal, false, true);
            PositionClearer.SetZerosForTotalPosition(simulatedTotal, false, true);

            if (m_Info.IncludeActual)
            {
                CalculatePositionCollection(RiskDataType.Actual, actualTotal, actual, underlying, runDate , bm);
            }

            if (m_Info.IncludeSimulated)
            {
                CalculatePositionCollection(RiskDataType.Simulated, simulatedTotal, simulated, underlying, runDate, bm);
            }
        }

        private void CalculatePositionCollection(RiskDataType scenarioType, Position total, Position[] positions, double underlying, DateTime runDate,
            ProTrader.Model.Interfaces.IBenchmarker bm)
        {
            // Null or empty arrays return early; CalculatePositions has already zeroed the total.
            if (positions == null || positions.Length == 0) 
            {
                return;
            }

            string sectionAlias;
            // Picks a benchmarking section name for each side; any other RiskDataType gets the
            // generic name.
            switch (scenarioType)
            {
                case RiskDataType.Actual:
                    sectionAlias = "calculatepositions_actual";
                    break;

                case RiskDataType.Simulated: 
                    sectionAlias = "calculatepositions_simulated";
                    break;

                default:
                    sectionAlias = "calculatepositions";
                    break;
            }

            using (var bmSection = m_Service.CreateBenchmarkingSection(bm, sectionAlias))
            {
                PositionClearer.SetZerosForTotalPosition(total, true, true);
                foreach (var position in positions)
                {
                    // Calculate the position
                    this.m_PositionCalculator.CalculatePosition(position, underlying, runDate, bm);
                    // Add the position's values to the total
                    PositionsCalculator.AddPositionValues(total, position);
                }
            }
        }

        /// <summary>
        /// Returns without setting any margin when the underlying is double.MinValue, margins are
        /// hidden or there is no account. Example: an actual margin of 1200 and a simulated margin
        /// of 300 give a total of 1500. GetRequiredMargin yields 0 when there is no data and -1
        /// when the estimate throws, and either value enters the sum as it is.
        /// </summary>
        private void CalculateRequiredMargin(
            IBTAccount acctObj,
            Position actual,
            Position simulated,
            Position total,
            double underlying,
            ProTrader.Model.Interfaces.IBenchmarker bm,
            ArrayList newOrders,
            ArrayList actualOrders)
        {
            if(underlying == double.MinValue || !m_Info.RequiredMarginVisible || acctObj == null)
            {
                return;
            }
            if (newOrders != null)
                simulated.RequiredMargin = GetRequiredMargin(acctObj, MarginType.Simulated, underlying, newOrders, bm);
            if (actualOrders != null)
                actual.RequiredMargin = GetRequiredMargin(acctObj, MarginType.Actual, underlying, actualOrders, bm);

            total.RequiredMargin = simulated.RequiredMargin + actual.RequiredMargin; // Sum over both position types
        }

        /// <summary>
        /// Keeps only non-null positions that carry a BTOpenPosition; only these get orders and
        /// clones.
        /// </summary>
        private static IEnumerable<Position> GetRealPositions(IEnumerable<Position> positions)
        {
            return positions.Where(p => p != null && p.BTOpenPosition != null);
        }

        /// <summary>
        /// Returns null for null input. Otherwise there is one order per real position, keyed by
        /// OrderNumber cast to int. A later position with the same key replaces the earlier order,
        /// and a position whose order creation returns null gets no entry.
        /// </summary>
        private Dictionary<int, IOrderOpen> GetIOrderOpenList(IEnumerable<Position> positions, ProTrader.Model.Interfaces.IBenchmarker bm)
        {
            if (positions != null)
            {
                var orders = new Dictionary<int, IOrderOpen>();

                using (m_Service.CreateBenchmarkingSection(bm, "getorders"))
                {
                    foreach (var position in GetRealPositions(positions))
                    {
                        // Create an open order for each position
                        using (m_Service.CreateBenchmarkingSection(bm, "btlorderfromposition"))
                        {
                            var op = this.m_PositionCalculator.CreateOpenOrderFromPosition(position);
                            if (op != null)
                            {
                                orders[(int)position.OrderNumber] = op;
                            }
                        }
                    }

                    return orders;
                }
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Returns null when either argument is null, and RiskScenarioState then keeps an empty
        /// array. A position with no matching order is still cloned, with a null order.
        /// </summary>
        private List<Position> ClonePositions(IEnumerable<Position> positions, Dictionary<int, IOrderOpen> orders, ProTrader.Model.Interfaces.IBenchmarker bm)
        {
            if (positions != null && orders != null)
            {
                var ret = new List<Position>();

                foreach (var position in GetRealPositions(positions))
                {
                    using (m_Service.CreateBenchmarkingSection(bm, "cloneposition"))
                    {
                        IOrderOpen op = null; 
                        orders.TryGetValue((int)position.OrderNumber, out op);
                        ret.Add(this.m_PositionCalculator.CopyPosition(position, op));
                    }
                }

                return ret;
            }
            else
            {
                return null;
            }
        }

        // Calculate margin for the active customer
        private double GetRequiredMargin(
            IBTAccount acctObj,
            MarginType mgnType,
            double underlying,
            ArrayList orders,
            ProTrader.Model.Interfaces.IBenchmarker bm)
        {
            // Any exception is logged and reported as a margin of -1 rather than reaching the work
            // item.
            try
            {
                // The section name comes from the enum name; for example, MarginType.Simulated
                // gives requiredmargin_simulated.
                string sectionAlias = "requiredmargin_" + mgnType.ToString().ToLower();
                using (m_Service.CreateBenchmarkingSection(bm, sectionAlias))
                {
                    // Get the estimated margin data
                    var data = acctObj.EstimatedBalanceInfo(
                        m_Info.ActiveCustomer, orders, true, underlying);
                    
                    if (data != null)
                    {
                        return data.MarginAdjustment;
                    }
                    else
                    {
                        return 0.0;
                    }
                }
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
                return -1;
            }
        }

        #endregion

        #region Private

        /// <summary>
        /// Combined values are plain sums of actual and simulated. The Platform fields are set
        /// equal to the combined values just computed, and the Today fields are summed separately.
        /// Example: an actual Delta of 3 and a simulated Delta of -1 give Delta and DeltaPlatform
        /// of 2.
        /// </summary>
        private void SetScenarioTotalValues(Position total, Position actual, Position simulated)
        {
            total.Delta = actual.Delta + simulated.Delta;
            total.Gamma = actual.Gamma + simulated.Gamma;
            total.Theta = actual.Theta + simulated.Theta;
            total.Vega = actual.Vega + simulated.Vega;
            total.Premium = actual.Premium + simulated.Premium;
            total.Intrinsic = actual.Intrinsic + simulated.Intrinsic;
            total.ProfitLoss = actual.ProfitLoss + simulated.ProfitLoss;

            total.DeltaPlatform = total.Delta;
			total.GammaPlatform = total.Gamma;
			total.ThetaPlatform = total.Theta;
			total.VegaPlatform = total.Vega;
			total.PremiumPlatform = total.Premium;
			total.IntrinsicPlatform = total.Intrinsic;
			total.ProfitLossPlatform = total.ProfitLoss;

            total.DeltaToday = actual.DeltaToday + simulated.DeltaToday;
            total.GammaToday = actual.GammaToday + simulated.GammaToday;
            total.ThetaToday = actual.ThetaToday + simulated.ThetaToday;
            total.VegaToday = actual.VegaToday + simulated.VegaToday;
            total.PremiumToday = actual.PremiumToday + simulated.PremiumToday;
            total.IntrinsicToday = actual.IntrinsicToday + simulated.IntrinsicToday;
            total.ProfitLossToday = actual.ProfitLossToday + simulated.ProfitLossToday;
        }

        /// <summary>
        /// Copies the seven base values and seven Today values from a computed total;
        /// RequiredMargin and the Platform fields are left untouched.
        /// </summary>
        private void SetScenarioValues(Position scenario, Position total)
        {
			scenario.Delta = total.Delta;
			scenario.Gamma = total.Gamma;
			scenario.Theta = total.Theta;
			scenario.Vega = total.Vega;
			scenario.Premium = total.Premium;
			scenario.Intrinsic = total.Intrinsic;
			scenario.ProfitLoss = total.ProfitLoss;
			scenario.DeltaToday = total.DeltaToday;
			scenario.GammaToday = total.GammaToday;
			scenario.ThetaToday = total.ThetaToday;
			scenario.VegaToday = total.VegaToday;
			scenario.PremiumToday = total.PremiumToday;
			scenario.IntrinsicToday = total.IntrinsicToday;
			scenario.ProfitLossToday = total.ProfitLossToday;
        }
        #endregion
        #region Nested Types

        // Initial risk calculator state
        private class RiskCalculatorState
        {
            public readonly IBTAccount Account;
            /// <summary>
            /// Pending work-item count, starting at the grid size and counted down under
            /// m_calcLock; reaching zero or below sets m_calcFinishedEvent.
            /// </summary>
            private int m_activeCalcCount;
            public readonly double Last;
            public readonly double ExchangeRate;
            public readonly double ContractSize;
            public readonly ArrayList NewOrderList;
            public readonly ArrayList ActualOrderList;
            public readonly DateTime CalculationDate;

            private readonly object m_calcLock = new object();
            private readonly ManualResetEvent m_calcFinishedEvent = new ManualResetEvent(false);
            /// <summary>
            /// Results keyed by scenario index, written from worker threads under the dictionary's
            /// SyncRoot.
            /// </summary>
            private readonly Dictionary<int, RiskScenarioState> m_intermediateRiskResults = new Dictionary<int, RiskScenarioState>();

            public RiskCalculatorState(int initialUnderlyingCount, IBTAccount account, double last, double exchangeRate, double contractSize, ArrayList newOrderList, ArrayList actualOrderList, DateTime runDate)
            {
                m_activeCalcCount = initialUnderlyingCount;
                Account = account;
                Last = last;
                ExchangeRate = exchangeRate;
                ContractSize = contractSize;
                NewOrderList = newOrderList;
                ActualOrderList = actualOrderList;
                CalculationDate = runDate;
            }

            /// <summary>
            /// Overwrites any earlier entry for the same index.
            /// </summary>
            public void SetRiskScenario(RiskScenarioState state)
            {
                lock (((ICollection)m_intermediateRiskResults).SyncRoot)
                {
                    m_intermediateRiskResults[state.Index] = state;
                }
            }

            public void DecrementCalculationCount()
            {
                lock (m_calcLock)
                {
                    m_activeCalcCount--;
                    if (m_activeCalcCount <= 0) m_calcFinishedEvent.Set();
                }
            }

            /// <summary>
            /// Waits without a timeout. The dictionary is then read without its lock. That works
            /// because each work item calls SetRiskScenario before its countdown, so every stored
            /// result is present once the event is set.
            /// </summary>
            public void EndProcessing(ScenarioContainer scenarios)
            {
                m_calcFinishedEvent.WaitOne(-1, false);
                foreach (KeyValuePair<int, RiskScenarioState> results in m_intermediateRiskResults)
                {
                    int index = results.Key;
                    RiskScenarioState state = results.Value;

                    // References to the index's three totals are taken first. ClearAllForIndex
                    // then runs, and the stored scenario totals are added into those same objects.
                    Position total = scenarios.Total[index];
                    Position actual = scenarios.Actual[index];
                    Position simulated = scenarios.Simulated[index];
                    scenarios.ClearAllForIndex(index);

                    GetScenarioRiskSums(total, actual, simulated, state);
                }

                // Increments run only after every index is merged, because each point is compared
                // with the one before it.
                for (int i = 0; i < scenarios.Underlying.Count; i++)
                {
                    SetIncrementsForScenario(RiskDataType.Actual, scenarios, i);
                    SetIncrementsForScenario(RiskDataType.Simulated, scenarios, i);
                    SetIncrementsForScenario(RiskDataType.Combined, scenarios, i);
                }
            }

            /// <summary>
            /// IncPremium and IncPL are differences from the previous, lower grid point. At index
            /// 0, IncPremium is set to 0 and IncPL is not written. Example: a premium of 150 at
            /// index 2 and 120 at index 1 gives IncPremium 30.
            /// </summary>
            private void SetIncrementsForScenario(RiskDataType scenarioType, ScenarioContainer scenarios, int index)
            {
                Position data = null;
                switch (scenarioType)
                {
                    case RiskDataType.Actual: data = scenarios.Actual[index]; break;
                    case RiskDataType.Simulated: data = scenarios.Simulated[index]; break;
                    case RiskDataType.Combined: data = scenarios.Total[index]; break;
                }

                if (index > 0)
                {
                    Position prevData = null;
                    switch (scenarioType)
                    {
                        case RiskDataType.Actual: prevData = scenarios.Actual[index - 1]; break;
                        case RiskDataType.Simulated: prevData = scenarios.Simulated[index - 1]; break;
                        case RiskDataType.Combined: prevData = scenarios.Total[index - 1]; break;
                    }

                    data.IncPremium = data.Premium - prevData.Premium;
                    data.IncPL = data.ProfitLoss - prevData.ProfitLoss;
                }
                else
                {
                    data.IncPremium = 0;
                }

                // The divisor depends on the bracket Last falls in. Example: Delta 2, ExchangeRate
                // 1.1 and ContractSize 100000 give 2 * 1.1 * 100000 / 10000 = 22 for Last 1.3, and
                // 2200 for Last 120. Above 250 the exchange rate is unused and the result is Delta
                // * ContractSize.
                if (Last > 250)
                {
                    data.DollarDelta = (data.Delta * ContractSize) / 1;
                }
                else if (Last > 10)
                {
                    data.DollarDelta = (data.Delta * ExchangeRate * ContractSize) / 100;
                }
                else
                {
                    data.DollarDelta = (data.Delta * ExchangeRate * ContractSize) / 10000;
                }
            }
        }

        // Temp state for each scenario
        private class RiskScenarioState
        {
            public readonly int Index;
            public readonly double Underlying;
            public readonly Position CombinedTotal = new Position();
            public readonly Position ActualTotal = new Position();
            public readonly Position SimulatedTotal = new Position();
            /// <summary>
            /// Both start as empty arrays, so a null list passed to the constructor leaves the
            /// scenario with no positions rather than null.
            /// </summary>
            public readonly Position[] Actual = new Position[0];
            public readonly Position[] Simulated = new Position[0];

            public RiskScenarioState(int index, double underlying, List<Position> simulated, List<Position> actual, string symbol)
            {
                Index = index;
                Underlying = underlying;
                // All three totals carry the symbol as their Product.
                CombinedTotal.Product = symbol;
                ActualTotal.Product = symbol;
                SimulatedTotal.Product = symbol;
                if (actual != null) Actual = actual.ToArray();
                if (simulated != null) Simulated = simulated.ToArray();
            }
        }

        private enum MarginType
        {
            Actual,
            Simulated
        }
        #endregion
    }

    /// <summary>
    /// Wraps a SettingsFactory built from the prices settings service; Create returns whatever that
    /// factory creates.
    /// </summary>
    public class RiskManagerSettingsFactory
    {
        readonly SettingsFactory m_Factory;

        public RiskManagerSettingsFactory(IPricesSettingsService service)
        {
            m_Factory = new SettingsFactory(service);
        }

        public Settings Create()
        {
            return m_Factory.Create();
        }
    }
}
