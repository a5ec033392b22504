/*
 * Settings for a numeric spin editor: step, range and display format. By default the range is 0 to
 * int.MaxValue, the format is undefined, and Increment stays 0 until set.
 */
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class SpinEditorProperties : EditorProperties
    {
        public decimal Increment { get; internal set; }

        public decimal Minimum { get; internal set; }

        public decimal Maximum { get; internal set; }

        public DoubleFormat Format { get; internal set; }

        public SpinEditorProperties()
        {
            Minimum = 0;
            Maximum = int.MaxValue;
            Format = DoubleFormat.Undefined;
        }
    }
}
