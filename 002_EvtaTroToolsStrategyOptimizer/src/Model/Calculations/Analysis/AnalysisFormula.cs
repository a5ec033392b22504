/*
 * Base class for a single per-option analysis value. The factory fills the market settings through
 * properties that are public to set but protected to read. Both interface Calculate calls forward
 * to protected virtual overloads, which by default reach the abstract CalculateCore. The
 * strike-based overload turns isCall into a Call or Put type and passes Symbol and the service
 * along. It drops valDate and isBid, so a subclass that needs them must override Calculate itself.
 */
using System;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis
{
	public abstract class AnalysisFormula : IAnalysisFormula
	{
		public EvtaTro.Tools.Common.Services.EvtaTroTrader.IEvtaTroTraderService EvtaTroTraderService { protected get; set; }
		public string Symbol { protected get; set; }
		public double Domestic { protected get; set; }
		public double Foreign { protected get; set; }
		public double Factor { protected get; set; }

		protected abstract double CalculateCore(EvtaTro.Tools.Common.Data.Types type, double strike, string symbol, string Tenor, EvtaTro.Tools.Common.Services.EvtaTroTrader.IEvtaTroTraderService evtaTroTraderService, double underlying);
		protected abstract double CalculateCore(FxBPricesInterfaces.IOptionQuote optionQuote);

		protected virtual double Calculate(double last, double strike, string Tenor, DateTime valDate, bool isCall, bool isBid)
		{
			return CalculateCore(isCall ? EvtaTro.Tools.Common.Data.Types.Call : EvtaTro.Tools.Common.Data.Types.Put, strike, Symbol, Tenor, EvtaTroTraderService, last);
		}

		/// <summary>
		/// The explicit interface implementation hides Calculate from the public surface, so
		/// subclasses change behaviour by overriding the protected overload.
		/// </summary>
		double IAnalysisFormula.Calculate(double last, double strike, string Tenor, DateTime valDate, bool isCall, bool isBid)
		{
			return Calculate(last, strike, Tenor, valDate, isCall, isBid);
		}

		protected virtual double Calculate(FxBPricesInterfaces.IOptionQuote optionQuote, bool isBid)
		{
			return CalculateCore(optionQuote);
		}

		double IAnalysisFormula.Calculate(FxBPricesInterfaces.IOptionQuote optionQuote, bool isBid)
		{
			return Calculate(optionQuote, isBid);
		}
	}
}
