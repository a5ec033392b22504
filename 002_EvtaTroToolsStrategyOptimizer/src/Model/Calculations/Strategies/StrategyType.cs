/*
 * Names sixteen strategy kinds; each long kind at position n has its short counterpart at n + 8.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
	public enum StrategyType
	{
		LongCall,
		LongPut,
		LongCallSpread,
		LongPutSpread,
		LongCallCalendarSpread,
		LongPutCalendarSpread,
		LongStraddle,
		LongStrangle,
		ShortCallUnlimitedRisk,
		ShortPutUnlimitedRisk,
		ShortCallSpread,
		ShortPutSpread,
		ShortCallCalendarSpread,
		ShortPutCalendarSpread,
		ShortStraddle,
		ShortStrangle
	}
}
