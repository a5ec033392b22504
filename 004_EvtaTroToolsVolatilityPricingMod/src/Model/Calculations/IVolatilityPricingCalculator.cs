/*
 * Contract for turning one VolatilityPricingCalculatorInput into an output, through a full
 * calculation, premiums only, or the model only.
 */
namespace EvtaTro.Tools.VolatilityPricingModel.Model.Calculations
{

    public interface IVolatilityPricingCalculator
    {
        #region Methods

        VolatilityPricingCalculatorOutput Calculate(VolatilityPricingCalculatorInput input);
        VolatilityPricingCalculatorOutput CalculatePremiums(VolatilityPricingCalculatorInput input);
        VolatilityPricingCalculatorOutput CalculateModel(VolatilityPricingCalculatorInput input);

        #endregion
    }

}
