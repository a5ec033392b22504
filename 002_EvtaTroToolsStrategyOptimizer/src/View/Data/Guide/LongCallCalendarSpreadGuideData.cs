/*
 * Supplies the help-guide text of the long call calendar spread. Every property reads its resource
 * key through the language service on each access, so the text follows the current culture without
 * any refresh call. Picture returns a fixed bitmap from the project resources.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	/// <summary>
	/// Guide text for the long call calendar spread. Downside risk and margin stay at the base
	/// empty string.
	/// </summary>
	public class LongCallCalendarSpreadGuideData : GuideData
	{
		/// <summary>
		/// Tags the guide with its strategy type and passes the language service to the base, which
		/// exposes it as LanguageService.
		/// </summary>
		public LongCallCalendarSpreadGuideData(ILanguageService languageService) : base(StrategyType.LongCallCalendarSpread, languageService) { }

		public override string StrategyView => LanguageService.GetString("help.longcallcalendarspread.strategyview.sentencecase");
		public override string StrategyImplementation => LanguageService.GetString("help.longcallcalendarspread.strategyimplementation.sentencecase");
		public override string UpsidePotential => LanguageService.GetString("help.longcallcalendarspread.upsidepotential.sentencecase");
		public override string BreakevenPointAtExpiry => LanguageService.GetString("help.longcallcalendarspread.breakevenpointatexpiry.sentencecase");
		public override string Comment => LanguageService.GetString("help.longcallcalendarspread.comment.sentencecase");
		public override Bitmap Picture => LongCallCalendarSpread;
	}
}
