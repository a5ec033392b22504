/*
 * Supplies the full guide content for the ShortStrangle strategy, overriding all seven text
 * sections with key lookups in the language service and taking its picture from Resources.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class ShortStrangleGuideData : GuideData
	{
		/// <summary>
		/// Hands StrategyType.ShortStrangle and the language service to the base, which exposes
		/// them as StrategyType and LanguageService.
		/// </summary>
		public ShortStrangleGuideData(ILanguageService languageService) : base(StrategyType.ShortStrangle, languageService) { }

		/// <summary>
		/// Every section calls GetString again on each read, so no text is held in this object.
		/// </summary>
		public override string StrategyView => LanguageService.GetString("help.shortstrangle.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("help.shortstrangle.strategyimplementation.sentencecase");
		public override string UpsidePotential => LanguageService.GetString("help.shortstrangle.upsidepotential.sentencecase");
		public override string BreakevenPointAtExpiry => LanguageService.GetString("help.shortstrangle.breakevenpointatexpiry.sentencecase");
		public override string DownsideRisk => LanguageService.GetString("help.shortstrangle.downsiderisk.sentencecase");
		public override string Margin => LanguageService.GetString("help.shortstrangle.margin.sentencecase");
		public override string Comment => LanguageService.GetString("help.shortstrangle.comment.sentencecase");

		/// <summary>
		/// Bound to Resources.ShortStrangle through using static.
		/// </summary>
		public override Bitmap Picture => ShortStrangle;
	}
}
