/*
 * Returns an option's bid or ask premium, rounded to the Factor grid. It overrides both Calculate
 * overloads rather than going through CalculateCore, and both CalculateCore overrides throw
 * NotSupportedException.
 */
using System;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis
{
	public class AnalysisPremium : AnalysisFormula
	{
		protected override double Calculate(double last, double strike, string Tenor, DateTime valDate, bool isCall, bool isBid)
		{
			// Unlike the Greek formulas, this fetches the quote by valuation date rather than by
			// underlying price, so last is not used here.
			var item = EvtaTro.Tools.Common.Services.EvtaTroTrader.OptionQuoteHelper.GetQuote(strike, isCall ? EvtaTro.Tools.Common.Data.Types.Call : EvtaTro.Tools.Common.Data.Types.Put, Symbol, Tenor.ToString(), EvtaTroTraderService, valDate);
			var num = Calculate(item, isBid);

			// The result is rounded to a multiple of 1/Factor. For example, 0.012347 with Factor
			// 10000 gives Math.Round(123.47) = 123, which becomes 0.0123.
			if (num != 0d)
			{
				return Math.Round(num * Factor) / Factor;
			}
			return 0d;
		}

		/// <summary>
		/// isBid picks the bid or the ask price. A null quote, or an exception (which is logged),
		/// returns 0, and the caller above then skips rounding.
		/// </summary>
		protected override double Calculate(FxBPricesInterfaces.IOptionQuote optionQuote, bool isBid)
		{
			try
			{
				if (optionQuote != null)
				{
					return optionQuote.PriceData(isBid ? FxBPricesInterfaces.PriceValueTypes.Bid : FxBPricesInterfaces.PriceValueTypes.Ask);
				}
			}
			catch (Exception exception)
			{
				Common.Services.Logging.LoggingService.Instance.Log(exception.ToString());
			}
			return 0d;
		}

		protected override double CalculateCore(EvtaTro.Tools.Common.Data.Types type, double strike, string symbol, string Tenor, EvtaTro.Tools.Common.Services.EvtaTroTrader.IEvtaTroTraderService evtaTroTraderService, double underlying)
		{
			throw new NotSupportedException();
		}
		protected override double CalculateCore(FxBPricesInterfaces.IOptionQuote optionQuote)
		{
			throw new NotSupportedException();
		}
	}
}
