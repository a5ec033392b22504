/*
 * Supplies the full guide content for the ShortCallUnlimitedRisk strategy: all seven text sections
 * are overridden, each fetched from the language service by its key on every read, and the picture
 * is the Resources bitmap of the same name.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class ShortCallUnlimitedRiskGuideData : GuideData
	{
		/// <summary>
		/// The StrategyType passed to the base identifies which strategy this guide describes.
		/// </summary>
		public ShortCallUnlimitedRiskGuideData(ILanguageService languageService) : base(StrategyType.ShortCallUnlimitedRisk, languageService) { }

		public override string StrategyView => LanguageService.GetString("help.shortcallunlimitedrisk.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("help.shortcallunlimitedrisk.strategyimplementation.sentencecase");
		public override string UpsidePotential => LanguageService.GetString("help.shortcallunlimitedrisk.upsidepotential.sentencecase");
		public override string BreakevenPointAtExpiry => LanguageService.GetString("help.shortcallunlimitedrisk.breakevenpointatexpiry.sentencecase");
		public override string DownsideRisk => LanguageService.GetString("help.shortcallunlimitedrisk.downsiderisk.sentencecase");
		public override string Margin => LanguageService.GetString("help.shortcallunlimitedrisk.margin.sentencecase");
		public override string Comment => LanguageService.GetString("help.shortcallunlimitedrisk.comment.sentencecase");
		/// <summary>
		/// Resolved through using static on Resources, so the name refers to the bitmap rather than
		/// the enum member.
		/// </summary>
		public override Bitmap Picture => ShortCallUnlimitedRisk;
	}
}
