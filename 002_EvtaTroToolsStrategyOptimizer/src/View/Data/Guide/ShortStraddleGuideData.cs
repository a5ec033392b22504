/*
 * Supplies the full guide content for the ShortStraddle strategy: all seven sections come from
 * language-service lookups by key on each read, and the picture is the matching Resources bitmap.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide 
{
	public class ShortStraddleGuideData : GuideData
	{
		/// <summary>
		/// The base constructor stores both the StrategyType and the language service that every
		/// property below reads through.
		/// </summary>
		public ShortStraddleGuideData(ILanguageService languageService) : base(StrategyType.ShortStraddle, languageService) { }

		public override string StrategyView => LanguageService.GetString("help.shortstraddle.strategyview.sentencecase"); 
		public override string StrategyImplementation => LanguageService.GetString("help.shortstraddle.strategyimplementation.sentencecase");
		public override string UpsidePotential => LanguageService.GetString("help.shortstraddle.upsidepotential.sentencecase");
		public override string BreakevenPointAtExpiry => LanguageService.GetString("help.shortstraddle.breakevenpointatexpiry.sentencecase");
		public override string DownsideRisk => LanguageService.GetString("help.shortstraddle.downsiderisk.sentencecase");
		public override string Margin => LanguageService.GetString("help.shortstraddle.margin.sentencecase");
		public override string Comment => LanguageService.GetString("help.shortstraddle.comment.sentencecase");
		/// <summary>
		/// Resolved through using static to Resources.ShortStraddle, not the enum member of the
		/// same name.
		/// </summary>
		public override Bitmap Picture => ShortStraddle;
	}
}
