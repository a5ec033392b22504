/*
 * Table data whose rows are PremiumTableRow entries.
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data
{

    public class PremiumTable : TableData<PremiumTableRow>
    {
    }

}
