/*
 * Builds one instance of each strategy class at construction, keyed by the type it reports, and
 * hands those same instances out on every Create call. Create stamps the trader service and the
 * current session state onto the instance, so BeginOptimizeSession must come first.
 * EndOptimizeSession only drops the factory's reference; instances already handed out keep theirs
 * until the next Create. Because instances are shared, a Create in a new session changes the state
 * of instances returned earlier. Unregistered types get a fresh NullStrategy, which produces no
 * results.
 */
using System;
using System.Collections.Generic;

using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies.Core;

namespace EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies
{
	public class StrategyFactory
	{
		private readonly IEvtaTroTraderService m_EvtaTroTraderService;
		private StrategyOptimizerSharedState m_SharedState = null;

		private readonly Dictionary<StrategyType, Strategy> m_Strategies = new Dictionary<StrategyType, Strategy>();

		public StrategyFactory(IEvtaTroTraderService evtaTroTraderService)
		{
			m_EvtaTroTraderService = evtaTroTraderService;
			RegisterStrategies();
		}

		public void BeginOptimizeSession(StrategyOptimizerSharedState state)
		{
			m_SharedState = state;
		}

		public void EndOptimizeSession()
		{
			m_SharedState = null;
		}

		public IStrategy Create(StrategyType strategyType)
		{
			Strategy strategy = GetStrategy(strategyType);
			strategy.EvtaTroTraderService = m_EvtaTroTraderService;
			strategy.SharedState = m_SharedState;
			return strategy;
		}

		private void RegisterStrategies()
		{
			RegisterStrategy<LongCallStrategy>();
			RegisterStrategy<LongPutStrategy>();
			RegisterStrategy<ShortCallStrategy>();
			RegisterStrategy<ShortPutStrategy>();
			RegisterStrategy<LongCallCalendarSpreadStrategy>();
			RegisterStrategy<ShortCallCalendarSpreadStrategy>();
			RegisterStrategy<LongPutCalendarSpreadStrategy>();
			RegisterStrategy<ShortPutCalendarSpreadStrategy>();
			RegisterStrategy<LongCallSpreadStrategy>();
			RegisterStrategy<ShortCallSpreadStrategy>();
			RegisterStrategy<ShortPutSpreadStrategy>();
			RegisterStrategy<LongPutSpreadStrategy>();
			RegisterStrategy<LongStraddleStrategy>();
			RegisterStrategy<ShortStraddleStrategy>();
			RegisterStrategy<LongStrangleStrategy>();
			RegisterStrategy<ShortStrangleStrategy>();
		}

		/// <summary>
		/// Activator needs a public parameterless constructor; two classes that report the same
		/// StrategyType make Dictionary.Add throw during construction.
		/// </summary>
		private void RegisterStrategy<TStrategy>() where TStrategy : Strategy
		{
			TStrategy strategy = (TStrategy)Activator.CreateInstance(typeof(TStrategy));
			m_Strategies.Add(strategy.StrategyType, strategy);
		}

		private Strategy GetStrategy(StrategyType strategyType)
		{
			if (!m_Strategies.ContainsKey(strategyType))
			{
				// Not cached, so each request for an unregistered type gets a new instance; its
				// LongCall type never clashes because it is not registered.
				return new NullStrategy();
			}

			return m_Strategies[strategyType];
		}
	}
}
