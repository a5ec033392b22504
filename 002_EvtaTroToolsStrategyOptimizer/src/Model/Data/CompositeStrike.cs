/*
 * A CompositeValue specialised to double parts; it adds no members.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	public class CompositeStrike : CompositeValue<double>
	{
		public CompositeStrike() { }
	}
}
