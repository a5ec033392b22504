/*
 * Defines two calculations that each turn a MarginCalculatorInput into a MarginCalculatorOutput.
 */
namespace EvtaTro.Tools.MarginCalculator.Model.Calculations
{
    public interface IMarginCalculator
    {
        MarginCalculatorOutput CalculatePremium(MarginCalculatorInput input);

        MarginCalculatorOutput CalculateMargin(MarginCalculatorInput input);
    }
}
