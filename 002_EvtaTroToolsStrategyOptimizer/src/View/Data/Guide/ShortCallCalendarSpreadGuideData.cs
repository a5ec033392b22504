/*
 * Supplies guide content for the ShortCallCalendarSpread strategy from language-service keys and a
 * Resources picture.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class ShortCallCalendarSpreadGuideData : GuideData
	{
		public ShortCallCalendarSpreadGuideData(ILanguageService languageService) : base(StrategyType.ShortCallCalendarSpread, languageService) { }

		/// <summary>
		/// Each section is looked up on every read; nothing is stored here.
		/// </summary>
		public override string StrategyView => LanguageService.GetString("help.shortcallcalendarspread.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("help.shortcallcalendarspread.strategyimplementation.sentencecase"); 
		/// <summary>
		/// BreakevenPointAtExpiry and DownsideRisk are not overridden, so for this strategy they
		/// come back as the base class's empty string.
		/// </summary>
		public override string UpsidePotential => LanguageService.GetString("help.txt.shortcallcalendarspread.upsidepotential.sentencecase");
		public override string Margin => LanguageService.GetString("help.shortcallcalendarspread.margin.sentencecase");
		public override string Comment => LanguageService.GetString("help.shortcallcalendarspread.comment.sentencecase");
		/// <summary>
		/// Bound to Resources.ShortCallCalendarSpread through using static.
		/// </summary>
		public override Bitmap Picture => ShortCallCalendarSpread;
	}
}
