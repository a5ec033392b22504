/*
 * Selects which measure a risk graph plots. The Dollar names are aliases with the same values as
 * Premium, Intrinsic and ProfitLoss.
 */
namespace EvtaTro.Tools.RiskManager.Model.Calculations.Data
{
  public enum RiskManagerGraphType
  {
    Delta = 0,
    Gamma = 1,
    Theta = 2,
    Vega = 3,
    Premium = 4,
    Intrinsic = 5,
    ProfitLoss = 6,
    RequiredMargin = 7,
    DeltaPercentage = 8,
    ThetaPercentage = 9,
    VegaPercentage = 10,
    DollarPremium = Premium, DollarIntrinsic = Intrinsic, DollarProfitLoss = ProfitLoss
  }
}
