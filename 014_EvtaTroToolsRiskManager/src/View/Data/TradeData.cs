/*
 * Lookup item that pairs a Trade with its display text for selection controls.
 */
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.RiskManager.Model.Data;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class TradeData : LookUpEditItem<Trade>
    {
        public TradeData(Trade trade, string displayText)
            : base(trade, displayText)
        {
        }
    }
}
