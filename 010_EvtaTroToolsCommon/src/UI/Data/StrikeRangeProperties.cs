/*
 * Immutable description of a strike range: the step, the bounds, a default value and a precision,
 * all fixed in the constructor. The bounds are decimal while the step and default are double, so
 * arithmetic that mixes them needs an explicit conversion.
 */
namespace EvtaTro.Tools.Common.UI.Data
{
    public class StrikeRangeProperties
    {
        public readonly double StrikeIncrement;
        public readonly decimal MinStrike;
        public readonly decimal MaxStrike;
        public readonly double DefaultValue;
        public readonly int Precision;

        public StrikeRangeProperties(double strikeIncrement, decimal minStrike, decimal maxStrike, double defaultValue, int precision)
        {
            StrikeIncrement = strikeIncrement;
            MinStrike = minStrike;
            MaxStrike = maxStrike;
            DefaultValue = defaultValue;
            Precision = precision;
        }
    }
}
