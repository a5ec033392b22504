/*
 * Declares how to build tooltip text for an option quote from its side and decimal places.
 */
using FxBPricesInterfaces;
using BridgeTraderInterfaces;


namespace EvtaTro.ProTrader.Model.Interfaces
{
    public interface IFinancialDataOptionsQuoteTooltip
    {
        string GetOptionQuoteToolTip(IOptionQuote optionQuote, BridgeTraderBuyIndicator buyOrSell, int decimalPlaces);
    }
}
