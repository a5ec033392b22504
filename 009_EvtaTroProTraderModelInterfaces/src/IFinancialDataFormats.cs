/*
 * Declares lookups for format strings and decimal places for prices and strikes. The decimal-place
 * count is either given directly or derived per symbol from an expiry date, a tenor or an option
 * quote range.
 */
using System;
using FxBPricesInterfaces;


namespace EvtaTro.ProTrader.Model.Interfaces
{
    public interface  IFinancialDataFormats
    {
        string GetDecimalFormatString(int decimalPlaces);
        string GetStrikeFormatString(int decimalPlaces);
        string GetStrikeFormatString(string symbol, DateTime expiry);
        string GetStrikeFormatString(string symbol, IOptionQuoteRange quoteRange);
        int GetStrikeDecimalPlaces(string symbol, DateTime expiry);
        int GetStrikeDecimalPlaces(string symbol, string tenor);
    }
}
