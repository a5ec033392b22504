/*
 * A CompositeValue specialised to string parts; it adds no members.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	public class CompositeTenor : CompositeValue<string>
	{
		public CompositeTenor() { }
	}
}
