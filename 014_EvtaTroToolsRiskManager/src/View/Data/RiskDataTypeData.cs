/*
 * Lookup item that pairs a RiskDataType value with its display text for selection controls.
 */
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.RiskManager.Model.Data;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class RiskDataTypeData : LookUpEditItem<RiskDataType>
    {
        public RiskDataTypeData(RiskDataType type, string displayText)
            : base(type, displayText)
        {
        }
    }
}
