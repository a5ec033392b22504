/*
 * Keeps ten result slots that all start out pointing at the shared SOResult.Empty, so a slot's
 * IsEmpty reports true until another result is stored in it.
 */
namespace EvtaTro.Tools.StrategyOptimizer.Model.Data
{
	#region Using Directives

	using System.Xml.Serialization;

	#endregion
	
	public class StrategyOptimizerSharedState
	{
		#region "const"

		const int NUM_RESULTS = 10;

		#endregion

		#region "Constructor"
		public StrategyOptimizerSharedState()
		{
			for (int i = 0; i < NUM_RESULTS; i++)
				SOResults[i] = SOResult.Empty;
		}

		#endregion

		#region "Public Properties"

		public SOResult[] SOResults { get; } = new SOResult[NUM_RESULTS];

		#endregion
	}
}
