/*
 * Supplies guide content for the ShortPutCalendarSpread strategy, reading its section texts from
 * the language service by key and its picture from Resources.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class ShortPutCalendarSpreadGuideData : GuideData
	{
		public ShortPutCalendarSpreadGuideData(ILanguageService languageService) : base(StrategyType.ShortPutCalendarSpread, languageService) { }

		/// <summary>
		/// Each read calls GetString again; the class keeps no text.
		/// </summary>
		public override string StrategyView => LanguageService.GetString("help.shortputcalendarspread.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("help.shortputcalendarspread.strategyimplementation.sentencecase");
		/// <summary>
		/// BreakevenPointAtExpiry and DownsideRisk are left to the base class and return an empty
		/// string.
		/// </summary>
		public override string UpsidePotential => LanguageService.GetString("help.shortputcalendarspread.upsidepotential.sentencecase");
		public override string Margin => LanguageService.GetString("help.shortputcalendarspread.margin.sentencecase");
		public override string Comment => LanguageService.GetString("help.shortputcalendarspread.comment.sentencecase");
		/// <summary>
		/// Bound to Resources.ShortPutCalendarSpread via using static.
		/// </summary>
		public override Bitmap Picture => ShortPutCalendarSpread;
	}
}
