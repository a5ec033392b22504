/*
 * Copies one scenario position's figures, including increments and dollar delta, into a risk table
 * row together with the underlying level it was computed at.
 */
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;

namespace EvtaTro.Tools.RiskManager.View.Utils
{
    public class RiskTableRowUpdater
    {
        public static void UpdateRiskRow(RiskTableRow row, double underlying, Position scenario)
        {
            row.Underlying = underlying;

            row.Delta = scenario.Delta;
            row.Gamma = scenario.Gamma;
            row.Theta = scenario.Theta;
            row.Vega = scenario.Vega;
            row.Premium = scenario.Premium;
            row.Intrinsic = scenario.Intrinsic;
            row.ProfitLoss = scenario.ProfitLoss;
            row.IncPremium = scenario.IncPremium;
            row.IncPL = scenario.IncPL;
            row.USDDelta = scenario.DollarDelta;
            // A negative required margin shows as an empty cell (null). Zero and above are copied
            // as they are.
            if (scenario.RequiredMargin >= 0)
                row.RequiredMargin = scenario.RequiredMargin;
            else
                row.RequiredMargin = null;
        }
    }
}
