/*
 * Supplies the help-guide text and diagram of the long put calendar spread. Each section's
 * resource key is looked up through the language service on every read, so a culture change shows
 * up the next time a property is read.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	/// <summary>
	/// Guide text for the long put calendar spread. All sections are overridden.
	/// </summary>
	public class LongPutCalendarSpreadGuideData : GuideData
	{
		/// <summary>
		/// Registers the guide under StrategyType.LongPutCalendarSpread and hands the language
		/// service to the base, which the properties below reach as LanguageService.
		/// </summary>
		public LongPutCalendarSpreadGuideData(ILanguageService languageService) : base(StrategyType.LongPutCalendarSpread, languageService) { }

		/// <summary>
		/// The string table spells this key "longputlcalendarspread".
		/// </summary>
		public override string StrategyView => LanguageService.GetString("help.longputlcalendarspread.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("help.longputcalendarspread.strategyimplementation.sentencecase");
		public override string UpsidePotential => LanguageService.GetString("help.longputcalendarspread.upsidepotential.sentencecase");
		public override string BreakevenPointAtExpiry => LanguageService.GetString("help.longputcalendarspread.breakevenpointatexpiry.sentencecase");
		public override string DownsideRisk => LanguageService.GetString("help.longputcalendarspread.downsiderisk.sentencecase");
		public override string Margin => LanguageService.GetString("help.longputcalendarspread.margin.sentencecase");
		public override string Comment => LanguageService.GetString("help.longputcalendarspread.comment.sentencecase");
		/// <summary>
		/// The bare name resolves to the bitmap of the statically imported Resources class.
		/// </summary>
		public override Bitmap Picture => LongPutCalendarSpread;
	}
}
