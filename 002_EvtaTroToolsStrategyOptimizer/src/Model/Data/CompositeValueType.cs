/*
 * Value layouts; DOUBLE_PAIR and PLUS_MINUS alias Composite and CompositeWithSign.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	public enum CompositeValueType
	{
		Single,
		Composite,
		CompositeWithSign,
		DOUBLE_PAIR = Composite,
		PLUS_MINUS = CompositeWithSign
	}
}
