/*
 * Pairs a strike's index and value with a display format and exposes the value as formatted text.
 */
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public sealed class FormattedStrikeData : StrikeData
    {
        /// <summary>
        /// Matches the name of the FormattedValue property below, for code that refers to it by
        /// string.
        /// </summary>
        public const string FormattedValueProperty = "FormattedValue";

        private readonly DoubleFormat m_Format;

        /// <summary>
        /// Takes the strike's index and value once at construction; the source strike object itself
        /// is not kept.
        /// </summary>
        public FormattedStrikeData(StrikeData strike, DoubleFormat format)
            : base(strike.Index, strike.Value)
        {
            m_Format = format;
        }

        public string FormattedValue
        {
            get
            {
                // Undefined bypasses the formatter and uses the plain ToString output.
                return m_Format == DoubleFormat.Undefined
                           ? Value.ToString()
                           : FormatHelper.FormatDouble(Value, m_Format);
            }
        }
    }
}
