/*
 * Supplies guide content for the ShortPutSpread strategy from language-service keys and a
 * Resources bitmap.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class ShortPutSpreadGuideData : GuideData
	{
		public ShortPutSpreadGuideData(ILanguageService languageService) : base(StrategyType.ShortPutSpread, languageService) { }

		/// <summary>
		/// Section texts are fetched on every read rather than stored.
		/// </summary>
		public override string StrategyView => LanguageService.GetString("help.shortputspread.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("help.shortputspread.strategyimplementation.sentencecase");
		/// <summary>
		/// BreakevenPointAtExpiry and Margin are not overridden, so they return the base class's
		/// empty string.
		/// </summary>
		public override string UpsidePotential => LanguageService.GetString("help.shortputspread.upsidepotential.sentencecase");
		public override string DownsideRisk => LanguageService.GetString("help.shortputspread.downsiderisk.sentencecase");
		public override string Comment => LanguageService.GetString("help.shortputspread.comment.sentencecase");
		/// <summary>
		/// Bound to Resources.ShortPutSpread via using static.
		/// </summary>
		public override Bitmap Picture => ShortPutSpread;
	}
}
