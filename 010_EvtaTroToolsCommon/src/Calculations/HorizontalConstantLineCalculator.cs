using System;

namespace EvtaTro.Tools.Common.Calculations
{
    /// <summary>
    /// Clamps chart deviation lines around the nearby center so they never fall outside the lower
    /// and upper scenario bounds.
    /// </summary>
    public class HorizontalConstantLineCalculator
    {
        private readonly NearByCalculator m_Calculator;
        private readonly double m_LowerScenario;
        private readonly double m_UpperScenario;

        /// <summary>
        /// Only the left lines are clamped to lowerScenario and only the right lines to
        /// upperScenario. The calculator supplies both the center and the deviation prices.
        /// </summary>
        public HorizontalConstantLineCalculator(NearByCalculator calculator, double lowerScenario, double upperScenario)
        {
            m_Calculator = calculator;
            m_LowerScenario = lowerScenario;
            m_UpperScenario = upperScenario;
        }

        /// <summary>
        /// Returns coresponding value of left constant line for index as a double value.
        /// Left line cannot be less than lower scenario.
        /// </summary>
        /// <param name="index">Index of left constant line.</param>
        /// <returns>Double value of left constant line.</returns>
        public double GetLeftLine(int index)
        {
            double value = GetXValue(index);
            // Clamping means lines far out to the left all collapse onto the lower scenario, so
            // several indices can return the same value.
            return value < m_LowerScenario ? m_LowerScenario : value;
        }

        /// <summary>
        /// Returns coresponding value of right constant line for index as a double value.
        /// Right line cannot be larger than upper scenario.
        /// </summary>
        /// <param name="index">Index of right constant line.</param>
        /// <returns>Double value of right constant line.</returns>
        public double GetRightLine(int index)
        {
            double value = GetXValue(index);
            // Lines far out to the right collapse onto the upper scenario in the same way.
            return value > m_UpperScenario ? m_UpperScenario : value;
        }

        /// <summary>
        /// Returns coresponding value of central constant line as a double value.
        /// Central line is equal to the central of calculator.
        /// </summary>
        /// <returns>Double value of central constant line.</returns>
        public double GetCentralLine()
        {
            return m_Calculator.Center;
        }

        /// <summary>
        /// The left and right sides share this helper, so the sign of the index decides which side
        /// of the center the price lands on.
        /// </summary>
        private double GetXValue(int index)
        {
            return m_Calculator.GetDeviationPrice(index);
        }
    }
}
