/*
 * Supplies guide content for the LongStrangle strategy: all seven text sections are looked up by
 * key in the language service on every read, and the picture is the Resources bitmap of the same
 * name.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class LongStrangleGuideData : GuideData
	{
		/// <summary>
		/// Passes StrategyType.LongStrangle to the base so callers can match this guide to its
		/// strategy.
		/// </summary>
		public LongStrangleGuideData(ILanguageService languageService) : base(StrategyType.LongStrangle, languageService) { }

		public override string StrategyView => LanguageService.GetString("help.longstrangle.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("help.longstrangle.strategyimplementation.sentencecase");
		public override string UpsidePotential => LanguageService.GetString("help.longstrangle.upsidepotential.sentencecase");
		public override string BreakevenPointAtExpiry => LanguageService.GetString("help.longstrangle.breakevenpointatexpiry.sentencecase");
		public override string DownsideRisk => LanguageService.GetString("help.longstrangle.downsiderisk.sentencecase");
		public override string Margin => LanguageService.GetString("help.longstrangle.margin.sentencecase");
		public override string Comment => LanguageService.GetString("help.longstrangle.comment.sentencecase");
		/// <summary>
		/// Bound to Resources.LongStrangle through using static.
		/// </summary>
		public override Bitmap Picture => LongStrangle;
	}
}
