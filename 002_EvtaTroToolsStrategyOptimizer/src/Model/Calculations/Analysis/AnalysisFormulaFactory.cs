/*
 * Builds analysis formulas that share one symbol, domestic and foreign rate, factor and trader
 * service, all captured once in the constructor. Each Create method makes a fresh formula and
 * passes it through InitializeFormula. That method copies the stored values into the formula's
 * setter-only properties, so every returned formula can be called through IAnalysisFormula without
 * further setup. Formulas are never cached or reused between calls.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis
{
	public class AnalysisFormulaFactory
	{
		private readonly string m_Symbol;
		private readonly double m_Domestic;
		private readonly double m_Foreign;
		private readonly double m_Factor;
		private readonly EvtaTro.Tools.Common.Services.EvtaTroTrader.IEvtaTroTraderService m_Service;

		public AnalysisFormulaFactory(EvtaTro.Tools.Common.Services.EvtaTroTrader.IEvtaTroTraderService service, string symbol, double domestic, double foreign, double factor)
		{
			m_Service = service;
			m_Symbol = symbol;
			m_Domestic = domestic;
			m_Foreign = foreign;
			m_Factor = factor;
		}

		public IAnalysisFormula CreateDelta()
		{
			return InitializeFormula(new EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis.AnalysisDelta());
		}

		public IAnalysisFormula CreateGamma()
		{
			return InitializeFormula(new EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis.AnalysisGamma());
		}

		public IAnalysisFormula CreateVega()
		{
			return InitializeFormula(new EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis.AnalysisVega());
		}

		public IAnalysisFormula CreateTheta()
		{
			return InitializeFormula(new EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis.AnalysisTheta());
		}

		public IAnalysisFormula CreatePremium()
		{
			return InitializeFormula(new EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis.AnalysisPremium());
		}

		/// <summary>
		/// All five inputs are set before the formula is returned. A formula built without this
		/// method holds default values instead, a null service and zero numbers.
		/// </summary>
		private AnalysisFormula InitializeFormula(EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Analysis.AnalysisFormula formula)
		{
			formula.EvtaTroTraderService = m_Service;
			formula.Domestic = m_Domestic;
			formula.Foreign = m_Foreign;
			formula.Symbol = m_Symbol;
			formula.Factor = m_Factor;
			return formula;
		}
	}
}
