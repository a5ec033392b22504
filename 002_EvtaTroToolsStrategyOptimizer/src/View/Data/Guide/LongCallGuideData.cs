/*
 * Supplies the guide content for the LongCall strategy: each section text is fetched from the
 * language service by its key, and the picture comes from the statically imported Resources.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class LongCallGuideData : GuideData
	{
		public LongCallGuideData(ILanguageService languageService) : base(StrategyType.LongCall, languageService) { }

		/// <summary>
		/// Every property is expression-bodied, so each read calls GetString anew and nothing is
		/// cached in this class.
		/// </summary>
		public override string StrategyView => LanguageService.GetString("help.longcall.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("help.longcall.strategyimplementation.sentencecase");
		public override string UpsidePotential => LanguageService.GetString("help.longcall.upsidepotential.sentencecase");
		public override string BreakevenPointAtExpiry => LanguageService.GetString("help.longcall.breakevenpoinatexpiry.sentencecase");
		public override string DownsideRisk => LanguageService.GetString("help.longcall.downsiderisk.sentencecase");
		public override string Margin => LanguageService.GetString("help.longcall.margin.sentencecase");
		public override string Comment => LanguageService.GetString("help.longcall.comment.sentencecase");
		/// <summary>
		/// Resolves to Resources.LongCall through the using static directive, not to the
		/// StrategyType member.
		/// </summary>
		public override Bitmap Picture => LongCall;
	}
}
