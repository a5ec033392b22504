/*
 * Supplies the full guide content for the ShortPutUnlimitedRisk strategy: every one of the seven
 * text sections is overridden with a language-service lookup by key, performed on each read, and
 * the picture is taken from Resources.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class ShortPutUnlimitedRiskGuideData : GuideData
	{
		/// <summary>
		/// Ties this guide to StrategyType.ShortPutUnlimitedRisk through the base constructor,
		/// which also keeps the language service for the lookups below.
		/// </summary>
		public ShortPutUnlimitedRiskGuideData(ILanguageService languageService) : base(StrategyType.ShortPutUnlimitedRisk, languageService) { }

		public override string StrategyView => LanguageService.GetString("help.shortputlunlimitedrisk.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("help.shortputunlimitedrisk.strategyimplementation.sentencecase");
		public override string UpsidePotential => LanguageService.GetString("help.shortputunlimitedrisk.upsidepotential.sentencecase");
		public override string BreakevenPointAtExpiry => LanguageService.GetString("help.shortputunlimitedrisk.breakevenpointatexpiry.sentencecase");
		public override string DownsideRisk => LanguageService.GetString("help.shortputunlimitedrisk.downsiderisk.sentencecase");
		public override string Margin => LanguageService.GetString("help.shortputunlimitedrisk.margin.sentencecase");
		public override string Comment => LanguageService.GetString("help.shortputunlimitedrisk.comment.sentencecase");

		/// <summary>
		/// Resolves to Resources.ShortPutUnlimitedRisk via using static.
		/// </summary>
		public override Bitmap Picture => ShortPutUnlimitedRisk;
	}
}
