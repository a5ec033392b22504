/*
 * Holds a loaded array of positions and hands out copies. Load stores the given array and marks
 * the provider ready, while Clear empties it and clears the flag. Get throws
 * InvalidOperationException until Load has run.
 */
using System;
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.Common.Services.EvtaTroTrader
{
    using Position = EvtaTro.Tools.Common.Data.Position;

    public class PositionsProvider : IPositionsProvider
    {
        public bool Ready { get; private set; }
        private Position[] m_Positions;

        public void Load(Position[] positions)
        {
            if (positions == null) { throw new ArgumentNullException("positions"); }
            m_Positions = positions;
            Ready = true;
        }

        public void Clear()
        {
            m_Positions = new Position[0];
            Ready = false;
        }

        public Position[] Get()
        {
            if (!Ready)
            {
                throw new InvalidOperationException("Can not get positions before they are loaded.");
            }
            // Each Position is cloned shallowly, so callers can change the copies' fields without
            // touching the stored ones; a null element in the loaded array throws here.
            var copy = new Position[m_Positions.Length];
            for (var i = 0; i < m_Positions.Length; i++)
            {
                copy[i] = m_Positions[i].Clone();
            }
            return copy;
        }
    }
}
