/*
 * Supplies the help-guide text and diagram of the long straddle, reading every section's localized
 * string through the language service at access time, so the shown text matches whatever culture
 * is active then.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	/// <summary>
	/// Guide text for the long straddle. All sections are overridden.
	/// </summary>
	public class LongStraddleGuideData : GuideData
	{
		/// <summary>
		/// Passes StrategyType.LongStraddle and the language service to the base, which exposes the
		/// service as LanguageService.
		/// </summary>
		public LongStraddleGuideData(ILanguageService languageService) : base(StrategyType.LongStraddle, languageService) { }

		public override string StrategyView => LanguageService.GetString("help.longstraddle.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("help.longstraddle.strategyimplementation.sentencecase");
		public override string UpsidePotential => LanguageService.GetString("help.longstraddle.upsidepotential.sentencecase");
		public override string BreakevenPointAtExpiry => LanguageService.GetString("help.longstraddle.breakevenpointatexpiry.sentencecase");
		public override string DownsideRisk => LanguageService.GetString("help.longstraddle.downsiderisk.sentencecase");
		public override string Margin => LanguageService.GetString("help.longstraddle.margin.sentencecase");
		public override string Comment => LanguageService.GetString("help.longstraddle.comment.sentencecase");
		/// <summary>
		/// LongStraddle here is the Resources bitmap from the using static import, not the enum
		/// member.
		/// </summary>
		public override Bitmap Picture => LongStraddle;
	}
}
