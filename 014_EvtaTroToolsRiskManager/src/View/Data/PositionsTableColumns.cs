/*
 * Numbers the positions grid columns. The trailing names are aliases, and several can share one
 * column; for example, FilledPrice, ProductSysCode and Last all equal Filled.
 */
using System;

namespace EvtaTro.Tools.RiskManager.View.Data
{
  public enum PositionsTableColumns
  {
    Symbol,
    Tenor,
    BuySell,
    Type,
    Strike,
    Quantity,
    Filled,
    Offset,
    Delta,
    Gamma,
    Theta,
    Vega,
    Premium,
    Intrinsic,
    PL,
    BS = BuySell, BuyOrSell = BuySell, FilledPrice = Filled, ProductSysCode = Filled,
    Header = Symbol, Expiration = Strike, NetQty = Quantity, Last = Filled, TheoValue = Offset, PremiumPaid = Premium, IntrVal = Intrinsic
  }
}
