/*
 * Reads one Greek from an option quote, with the subclass choosing which one through GreekType.
 * The strike-based overload first fetches the quote through OptionQuoteHelper.GetQuote, using the
 * underlying price. It then hands the quote to the quote-based overload, so both entry paths share
 * a single read.
 */
using System;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis
{
	public abstract class AnalysisGreekValue : AnalysisFormula
	{
		protected abstract FxBPricesInterfaces.GreekValueTypes GreekType { get; }
		
		protected override double CalculateCore(EvtaTro.Tools.Common.Data.Types type, double strike, string symbol, string Tenor, EvtaTro.Tools.Common.Services.EvtaTroTrader.IEvtaTroTraderService evtaTroTraderService, double underlying)
		{
			var item = EvtaTro.Tools.Common.Services.EvtaTroTrader.OptionQuoteHelper.GetQuote(strike, type, symbol, Tenor, evtaTroTraderService, underlying);
			return CalculateCore(item);
		}
		protected override double CalculateCore(FxBPricesInterfaces.IOptionQuote optionQuote)
		{
			try
			{
				// A null quote skips the read and falls through to 0.0. An exception gives the
				// same 0.0 after the quote details are logged.
				if (optionQuote != null)
				{
					return optionQuote.GreekData(GreekType);
				}
			}
			catch (Exception exception)
			{
				Common.Services.Logging.LoggingService.Instance.Log("Exception when calculating " + GreekType.ToString() + " value for " + optionQuote.OptionType.ToString() + " option " + string.Format("(symbol {0}, optiondate {1}, expiration {2}, ", optionQuote.SymbolLongName, optionQuote.DateOfOption, optionQuote.ExpirationDate) + string.Format("tenor {0}, strike {1}): {2}", optionQuote.ExpirationTenor, optionQuote.StrikePrice, exception.ToString()));
			}
			return 0.0;
		}
	}
}
