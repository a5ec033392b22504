/*
 * Wraps a model Instrument as a look-up item shown with caller-supplied display text.
 */
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.RiskManager.Model.Data;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class InstrumentData : LookUpEditItem<Instrument>
    {
        public InstrumentData(Instrument instrument, string displayText)
            : base(instrument, displayText)
        {
        }
    }
}
