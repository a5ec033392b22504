/*
 * Base for per-strategy guide content: each subclass fixes its StrategyType and returns localized
 * section texts and a picture for that strategy.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public abstract class GuideData
	{
		private readonly StrategyType m_Type;
		private readonly ILanguageService m_LanguageService;

		public abstract string StrategyView { get; }

		public abstract string StrategyImplementation { get; }
		/// <summary>
		/// These four sections return an empty string unless a subclass overrides them, so callers
		/// get empty text rather than null.
		/// </summary>
		public virtual string UpsidePotential => string.Empty;
		public virtual string BreakevenPointAtExpiry => string.Empty;
		public virtual string DownsideRisk => string.Empty;
		public virtual string Margin => string.Empty;
		public abstract string Comment { get; }

		public abstract Bitmap Picture { get; }

		protected GuideData(StrategyType strategyType, ILanguageService languageService)
		{
			m_Type = strategyType;
			m_LanguageService = languageService;
		}

		/// <summary>
		/// Exposed so subclasses can look up their text keys.
		/// </summary>
		protected ILanguageService LanguageService => m_LanguageService;
		public StrategyType StrategyType => m_Type;

	}

}
