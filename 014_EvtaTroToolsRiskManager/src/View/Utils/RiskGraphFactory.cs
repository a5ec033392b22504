/*
 * Builds a risk chart for one graph type from the scenario container's actual, simulated and total
 * positions, each read at every underlying level. The trade choice decides which of the three
 * series are built, each in a regular and a today variant. A first pass finds the largest absolute
 * value among the chosen series and picks one power-of-ten scale shared by all of them. A second
 * pass then builds the scaled, rounded points. Constant lines from the nearby calculator and the
 * underlying range are added last.
 */
using System;
using EvtaTro.Tools.Common.Calculations;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.Model.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Scenario;

namespace EvtaTro.Tools.RiskManager.View.Utils
{
    /// <summary>
    /// Keeps references to the shared scenario container and nearby calculator, so each graph
    /// reflects their contents at the moment it is created.
    /// </summary>
    public class RiskGraphFactory
    {
        private readonly ScenarioContainer m_Scenarios;
        private readonly NearByCalculator m_NearByCalculator;

        public RiskGraphFactory(ScenarioContainer scenarios, NearByCalculator nearByCalculator)
        {
            m_Scenarios = scenarios;
            m_NearByCalculator = nearByCalculator;
        }

        /// <summary>
        /// Both selector lookups run first, so an unsupported graph type throws
        /// ApplicationException before any scan or series work.
        /// </summary>
        public RiskManagerGraph CreateRiskGraph(Trade trade, RiskManagerGraphType type)
        {
            var value = GetValueFunctorFor(type);
            var valueToday = GetValueTodayFunctorFor(type);

            // Starts at 0, so when the trade selects no series the scale below stays 1.
            double maxValue = 0;

            if (ShouldCreateActualSeriesFor(trade))
            {
                maxValue = Math.Max(maxValue, GetAbsMaxValueActualSeries(value));
                maxValue = Math.Max(maxValue, GetAbsMaxValueActualSeries(valueToday));
            }

            if (ShouldCreateSimulatedSeriesFor(trade))
            {
                maxValue = Math.Max(maxValue, GetAbsMaxValueSimulatedSeries(value));
                maxValue = Math.Max(maxValue, GetAbsMaxValueSimulatedSeries(valueToday));
            }

            if (ShouldCreateCombinedSeriesFor(trade))
            {
                maxValue = Math.Max(maxValue, GetAbsMaxValueTotalSeries(value));
                maxValue = Math.Max(maxValue, GetAbsMaxValueTotalSeries(valueToday));
            }

            // Values up to 1e6 are drawn unscaled. Above that, the scale is the smallest power of
            // ten that brings the maximum down to 1e6 or less.
            double maxUnscaledValue = 1e6;
            double exponent = 0;
            if (maxValue > maxUnscaledValue)
            {
                // For example, maxValue 2.5e7 gives log10(25), about 1.4, which is rounded up to
                // 2, so the scale is 100 and the largest plotted value is 2.5e5. maxValue 1e7
                // gives exactly 1, which is kept, so the scale is 10.
                exponent = Math.Log10(maxValue / maxUnscaledValue);
                // Only a fractional exponent is rounded up; a whole number is left as it is.
                if (exponent > (int)exponent)
                    exponent = (int)exponent + 1;
            }
            double scale = Math.Pow(10, exponent);

            var graph = new RiskManagerGraph(scale);

            // Uses the same trade checks as the scan, so exactly the series that fed maxValue are
            // built, each divided by the shared scale.
            if (ShouldCreateActualSeriesFor(trade))
            {
                graph.ActualSeries = CreateActualSeries(value, scale);
                graph.ActualTodaySeries = CreateActualSeries(valueToday, scale);
            }

            if (ShouldCreateSimulatedSeriesFor(trade))
            {
                graph.SimulatedSeries = CreateSimulatedSeries(value, scale);
                graph.SimulatedTodaySeries = CreateSimulatedSeries(valueToday, scale);
            }

            if (ShouldCreateCombinedSeriesFor(trade))
            {
                graph.CombinedSeries = CreateTotalSeries(value, scale);
                graph.CombinedTodaySeries = CreateTotalSeries(valueToday, scale);
            }

            // Constant lines are set for every trade choice, even one that builds no series.
            SetConstantLines(graph);

            return graph;
        }

        #region Privates

        /// <summary>
        /// True for the four Trade values that include actual. The simulated and combined checks
        /// below follow the same pattern: CombinedActualSimulated turns on all three, while
        /// Combined turns on only the combined series.
        /// </summary>
        private bool ShouldCreateActualSeriesFor(Trade trade)
        {
            switch (trade)
            {
                case Trade.Actual:
                case Trade.CombinedActual:
                case Trade.ActualSimulated:
                case Trade.CombinedActualSimulated:
                    return true;
            }
            return false;
        }

        private bool ShouldCreateSimulatedSeriesFor(Trade trade)
        {
            switch (trade)
            {
                case Trade.Simulated:
                case Trade.CombinedSimulated:
                case Trade.ActualSimulated:
                case Trade.CombinedActualSimulated:
                    return true;
            }
            return false;
        }

        private bool ShouldCreateCombinedSeriesFor(Trade trade)
        {
            switch (trade)
            {
                case Trade.Combined:
                case Trade.CombinedSimulated:
                case Trade.CombinedActual:
                case Trade.CombinedActualSimulated:
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Maps the graph type to the Position property to plot. The today selector below mirrors
        /// it with the Today properties.
        /// </summary>
        private Func<Position, double> GetValueFunctorFor(RiskManagerGraphType type)
        {
            switch (type)
            {
                case RiskManagerGraphType.Delta:
                    return p => p.Delta;
                case RiskManagerGraphType.Gamma:
                    return p => p.Gamma;
                case RiskManagerGraphType.Theta:
                    return p => p.Theta;
                case RiskManagerGraphType.Vega:
                    return p => p.Vega;
                case RiskManagerGraphType.Premium:
                    return p => p.Premium;
                case RiskManagerGraphType.Intrinsic:
                    return p => p.Intrinsic;
                case RiskManagerGraphType.ProfitLoss:
                    return p => p.ProfitLoss;
                case RiskManagerGraphType.RequiredMargin:
                    return p => p.RequiredMargin;
                default:
                    throw new ApplicationException("Risk graph type not supported: " + type);
            }
        }

        private Func<Position, double> GetValueTodayFunctorFor(RiskManagerGraphType type)
        {
            switch (type)
            {
                case RiskManagerGraphType.Delta:
                    return p => p.DeltaToday;
                case RiskManagerGraphType.Gamma:
                    return p => p.GammaToday;
                case RiskManagerGraphType.Theta:
                    return p => p.ThetaToday;
                case RiskManagerGraphType.Vega:
                    return p => p.VegaToday;
                case RiskManagerGraphType.Premium:
                    return p => p.PremiumToday;
                case RiskManagerGraphType.Intrinsic:
                    return p => p.IntrinsicToday;
                case RiskManagerGraphType.ProfitLoss:
                    return p => p.ProfitLossToday;
                case RiskManagerGraphType.RequiredMargin:
                    // There is no Today counterpart here, so the today margin series repeats the
                    // regular margin values.
                    return p => p.RequiredMargin;
                default:
                    throw new ApplicationException("Risk graph type not supported: " + type);
            }
        }

        /// <summary>
        /// Scans indexes 0 to Underlying.Count - 1 for the largest absolute value; values 2 and -3,
        /// for example, give 3. Index 0 is read before the loop, so Actual needs at least one entry
        /// and at least as many entries as Underlying. The simulated and total scans work the same
        /// way.
        /// </summary>
        private double GetAbsMaxValueActualSeries(Func<Position, double> value)
        {
            double maximum = Math.Abs(value(m_Scenarios.Actual[0]));
            for (var i = 1; i < m_Scenarios.Underlying.Count; i++)
            {
                double currentValue = Math.Abs(value(m_Scenarios.Actual[i]));
                if (maximum < currentValue)
                {
                    maximum = currentValue;
                }
            }
            return maximum;
        }

        private double GetAbsMaxValueSimulatedSeries(Func<Position, double> value)
        {
            double maximum = Math.Abs(value(m_Scenarios.Simulated[0]));
            for (var i = 1; i < m_Scenarios.Underlying.Count; i++)
            {
                double currentValue = Math.Abs(value(m_Scenarios.Simulated[i]));
                if (maximum < currentValue)
                {
                    maximum = currentValue;
                }
            }
            return maximum;
        }

        private double GetAbsMaxValueTotalSeries(Func<Position, double> value)
        {
            double maximum = Math.Abs(value(m_Scenarios.Total[0]));
            for (var i = 1; i < m_Scenarios.Underlying.Count; i++)
            {
                double currentValue = Math.Abs(value(m_Scenarios.Total[i]));
                if (maximum < currentValue)
                {
                    maximum = currentValue;
                }
            }
            return maximum;
        }


        /// <summary>
        /// Divides each value by the shared scale before CreateSeries rounds it.
        /// </summary>
        private ChartSeries<ChartSeriesPoint> CreateActualSeries(Func<Position, double> value, double scale)
        {
            return CreateSeries(index => value(m_Scenarios.Actual[index]) / scale);
        }

        private ChartSeries<ChartSeriesPoint> CreateSimulatedSeries(Func<Position, double> value, double scale)
        {
            return CreateSeries(index => value(m_Scenarios.Simulated[index]) / scale);
        }

        private ChartSeries<ChartSeriesPoint> CreateTotalSeries(Func<Position, double> value, double scale)
        {
            return CreateSeries(index => value(m_Scenarios.Total[index]) / scale);
        }

        /// <summary>
        /// Pairs each underlying level i with value(i) as a chart point, in underlying order.
        /// Rounding uses the nearby calculator's DoubleFormat and is applied to the already-scaled
        /// value.
        /// </summary>
        private ChartSeries<ChartSeriesPoint> CreateSeries(Func<int, double> value)
        {
            var series = new ChartSeries<ChartSeriesPoint>();
            for (var i = 0; i < m_Scenarios.Underlying.Count; i++)
            {
                double roundedValue = FormatHelper.FormatDoubleToNumber(value(i), m_NearByCalculator.DoubleFormat);
                series.Add(new ChartSeriesPoint(m_Scenarios.Underlying[i], roundedValue));
            }
            return series;
        }
        
        /// <summary>
        /// Sets the central line and the left and right lines at -3 to 3 steps from the line
        /// calculator, using the first and last underlying levels as its range.
        /// </summary>
        private void SetConstantLines(RiskManagerGraph graph)
        {
            var lineCalculator = new HorizontalConstantLineCalculator(m_NearByCalculator, m_Scenarios.Underlying[0], m_Scenarios.Underlying[m_Scenarios.Underlying.Count - 1]);

            graph.ThreeSigmaLinePair.Left.SetValue(lineCalculator.GetLeftLine(-3));
            graph.TwoSigmaLinePair.Left.SetValue(lineCalculator.GetLeftLine(-2));
            graph.OneSigmaLinePair.Left.SetValue(lineCalculator.GetLeftLine(-1));

            graph.CentralSpotLine.SetValue(lineCalculator.GetCentralLine());

            graph.OneSigmaLinePair.Right.SetValue(lineCalculator.GetRightLine(1));
            graph.TwoSigmaLinePair.Right.SetValue(lineCalculator.GetRightLine(2));
            graph.ThreeSigmaLinePair.Right.SetValue(lineCalculator.GetRightLine(3));
        }
        #endregion
    }
}
