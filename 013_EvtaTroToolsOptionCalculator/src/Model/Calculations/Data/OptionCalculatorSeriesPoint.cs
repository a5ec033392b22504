/*
 * Chart point for a premium curve: Underlying and OptionPremium are aliases for the base point's X
 * and Y, so setting either writes the base coordinate directly; new points start at (0, 0).
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.OptionCalculator.Model.Calculations.Data
{
    public class OptionCalculatorSeriesPoint : ChartSeriesPoint
    {
        public OptionCalculatorSeriesPoint() :
            base(0, 0)
        {
        }

        public double Underlying
        {
            get
            {
                return X;
            }
            set
            {
                X = value;
            }
        }

        public double OptionPremium
        {
            get
            {
                return Y;
            }
            set
            {
                Y = value;
            }
        }
    }
}
