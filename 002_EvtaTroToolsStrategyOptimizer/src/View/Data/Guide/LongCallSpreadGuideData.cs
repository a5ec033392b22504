/*
 * Supplies guide content for the LongCallSpread strategy from language-service keys and a
 * Resources picture.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class LongCallSpreadGuideData : GuideData
	{
		public LongCallSpreadGuideData(ILanguageService languageService) : base(StrategyType.LongCallSpread, languageService) { }

		/// <summary>
		/// Each read calls GetString again; nothing is cached.
		/// </summary>
		public override string StrategyView => LanguageService.GetString("help.longcallspread.strategyview.sentencecase");

		public override string StrategyImplementation => LanguageService.GetString("help.longcallspread.strategyimplementation.sentencecase");

		/// <summary>
		/// BreakevenPointAtExpiry and Margin are not overridden here, so they return the base
		/// class's empty string.
		/// </summary>
		public override string UpsidePotential => LanguageService.GetString("help.longcallspread.upsidepotential.sentencecase");

		public override string DownsideRisk => LanguageService.GetString("help.longcallspread.downsiderisk.sentencecase");

		public override string Comment => LanguageService.GetString("help.longcallspread.comment.sentencecase");

		/// <summary>
		/// Resolves to Resources.LongCallSpread through the using static directive.
		/// </summary>
		public override Bitmap Picture => LongCallSpread;
	}
}
