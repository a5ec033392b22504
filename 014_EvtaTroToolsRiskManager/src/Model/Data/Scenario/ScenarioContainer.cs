/*
 * Keeps per-scenario data in parallel: a list of underlying prices and three position collections
 * for actual, simulated and total results, all indexed by scenario. The constructor sizes all four
 * to an odd count, AddScenario appends one entry to each, and Reset trims them back to the initial
 * count. When they are changed only through these methods, the four stay the same length.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;

namespace EvtaTro.Tools.RiskManager.Model.Data.Scenario
{
    public class ScenarioContainer
    {
        /// <summary>
        /// After the odd-count adjustment this default gives 21 scenarios.
        /// </summary>
        private const int INITIAL_NUMBER_OF_SCENARIOS = 20;
        public readonly int InitialScenarioCount;
        private readonly List<double> m_Underlying;
        private readonly PositionCollection m_Actual;
        private readonly PositionCollection m_Simulated;
        private readonly PositionCollection m_Total;

        public ScenarioContainer()
            : this(INITIAL_NUMBER_OF_SCENARIOS)
        {
        }

        public ScenarioContainer(int initialScenarioCount)
        {
            // For example, 20 becomes 21, while 7 stays 7.
            InitialScenarioCount = initialScenarioCount;
            //ensure that there is an odd number of Scenarios...
            //to create a payoff diagram, there must be an originalPremium...
            if (InitialScenarioCount % 2 == 0)
            {
                ++InitialScenarioCount;
            }

            // Starts with InitialScenarioCount prices of 0.0, one per initial slot.
            m_Underlying = new List<double>(new double[InitialScenarioCount]);
            m_Actual = new PositionCollection(InitialScenarioCount);
            m_Simulated = new PositionCollection(InitialScenarioCount);
            m_Total = new PositionCollection(InitialScenarioCount);
        }

        public List<double> Underlying { get { return m_Underlying; } }
        /// <summary>
        /// These return the collections' live arrays. AddScenario and Reset replace those arrays,
        /// so fetch them again after either call.
        /// </summary>
        public Position[] Actual { get { return m_Actual.ToArray(); } }
        public Position[] Simulated { get { return m_Simulated.ToArray(); } }
        public Position[] Total { get { return m_Total.ToArray(); } }

        public void AddScenario(double underlying)
        {
            // Non-positive prices and exact duplicates (double equality via List.Contains) are
            // ignored, so adding an existing price leaves the count unchanged.
            if (underlying > 0 && !m_Underlying.Contains(underlying))
            {
                m_Underlying.Add(underlying);
                m_Actual.Add(new Position());
                m_Simulated.Add(new Position());
                m_Total.Add(new Position());
            }
        }

        public void Reset()
        {
            // Does nothing unless scenarios were added. When it trims, Initialize creates fresh
            // Position objects for every slot, not only the extra ones, so earlier references no
            // longer belong to the container.
            if (m_Underlying.Count > InitialScenarioCount)
            {
                m_Underlying.RemoveRange(InitialScenarioCount, m_Underlying.Count - InitialScenarioCount);
                m_Actual.Initialize(InitialScenarioCount);
                m_Simulated.Initialize(InitialScenarioCount);
                m_Total.Initialize(InitialScenarioCount);
            }
        }

        public void ClearAllForIndex(int index)
        {
            // The bound is the price count, which matches the array lengths while the four stay in
            // step.
            if (index < 0 || index >= m_Underlying.Count)
            {
                throw new ArgumentException("Index outside of the scenarios bounds", "index");
            }
            // The properties return the live arrays, so the stored positions themselves are
            // zeroed.
            PositionClearer.SetAllZerosForScenarioPosition(Actual[index]);
            PositionClearer.SetAllZerosForScenarioPosition(Simulated[index]);
            PositionClearer.SetAllZerosForScenarioPosition(Total[index]);
        }
    }

}
