/*
 * Supplies the guide content for the LongPut strategy, overriding all seven text sections with
 * language-service lookups by key and taking its picture from Resources.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using System.Drawing;
using static EvtaTro.Tools.StrategyOptimizer.Properties.Resources;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class LongPutGuideData : GuideData
	{
		public LongPutGuideData(ILanguageService languageService) : base(StrategyType.LongPut, languageService) { }

		/// <summary>
		/// Each read calls GetString anew, so this class holds no copy of the text.
		/// </summary>
		public override string StrategyView => LanguageService.GetString("help.longput.strategyview.sentencecase"); 
		public override string StrategyImplementation => LanguageService.GetString("help.longput.strategyimplementation.sentencecase");
		public override string UpsidePotential => LanguageService.GetString("help.longput.upsidepotential.sentencecase");
		public override string BreakevenPointAtExpiry => LanguageService.GetString("help.longput.breakevenpoinatexpiry.sentencecase");
		public override string DownsideRisk => LanguageService.GetString("help.longput.downsiderisk.sentencecase");
		public override string Margin => LanguageService.GetString("help.longput.margin.sentencecase");
		public override string Comment => LanguageService.GetString("help.longput.comment.sentencecase");
		/// <summary>
		/// Resolves to Resources.LongPut via using static; an unqualified LongPut cannot mean the
		/// StrategyType member.
		/// </summary>
		public override Bitmap Picture => LongPut;
	}
}
