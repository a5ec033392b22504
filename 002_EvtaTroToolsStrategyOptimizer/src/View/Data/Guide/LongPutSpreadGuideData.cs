/*
 * Supplies the help-guide text and diagram of the long put spread; each property fetches its
 * string through the language service when read, so no value is cached here.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	/// <summary>
	/// Guide text for the long put spread. Breakeven and margin stay at the base empty string.
	/// </summary>
	public class LongPutSpreadGuideData : GuideData
	{
		/// <summary>
		/// Hands the strategy type and language service to GuideData and keeps no state of its own.
		/// </summary>
		public LongPutSpreadGuideData(ILanguageService languageService) : base(StrategyType.LongPutSpread, languageService) { }

		public override string StrategyView => LanguageService.GetString("help.longputspread.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("help.longputspread.strategyimplementation.sentencecase");
		public override string UpsidePotential => LanguageService.GetString("help.longputspread.upsidepotential.sentencecase");
		public override string DownsideRisk => LanguageService.GetString("help.longputspread.downsiderisk.sentencecase");
		public override string Comment => LanguageService.GetString("help.longputspread.comment.sentencecase");
		/// <summary>
		/// Resolves through the static Resources import to the LongPutSpread bitmap.
		/// </summary>
		public override Bitmap Picture => LongPutSpread;
	}
}
