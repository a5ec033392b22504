/*
 * Classifies the current user; Undefined is the default value of zero.
 */
namespace EvtaTro.Tools.RiskManager.Model.Data
{
  public enum PersonType
  {
    Undefined,
    Dealer,
    Customer,
    NonDealerMultipleAccounts
  }
}
