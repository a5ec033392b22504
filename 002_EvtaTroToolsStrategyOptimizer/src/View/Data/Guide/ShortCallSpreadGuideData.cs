/*
 * Supplies guide content for the ShortCallSpread strategy, reading each section from the language
 * service by key.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class ShortCallSpreadGuideData : GuideData
	{
		public ShortCallSpreadGuideData(ILanguageService languageService) : base(StrategyType.ShortCallSpread, languageService) { }

		public override string StrategyView => LanguageService.GetString("help.shortcallspread.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("helpt.shortcallspread.strategyimplementation.sentencecase");
		/// <summary>
		/// No overrides exist for BreakevenPointAtExpiry or Margin, so both return the base class's
		/// empty string.
		/// </summary>
		public override string UpsidePotential => LanguageService.GetString("help.shortcallspread.upsidepotential.sentencecase");
		public override string DownsideRisk => LanguageService.GetString("help.shortcallspread.downsiderisk.sentencecase");
		public override string Comment => LanguageService.GetString("help.shortcallspread.comment.sentencecase");
		/// <summary>
		/// Resolves to the Resources bitmap of the same name through the using static directive.
		/// </summary>
		public override Bitmap Picture => ShortCallSpread;
	}
}
