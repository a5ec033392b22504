/*
 * Holds an array of Position slots plus an optional total position. Initialize creates the slots,
 * Add grows the array one slot at a time, and Clear zeros every slot in place through
 * PositionClearer. An array returned by ToArray therefore sees the effect of Clear, but it goes
 * stale after Initialize or Add, because both replace the array.
 */
using System;
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.RiskManager.Model.Data.Positions
{
    public class PositionCollection
    {
        private Position[] m_Positions;
        private Position m_Total;

        public PositionCollection()
            : this(false)
        {
        }

        public PositionCollection(bool hasTotal)
            : this(hasTotal, 0)
        {
        }

        public PositionCollection(int length)
            : this(false, length)
        {
        }

        public PositionCollection(bool hasTotal, int length)
        {
            if (hasTotal)
            {
                m_Total = new Position();
            }
            Initialize(length);
        }

        /// <summary>
        /// Throws when the collection was built without a total, unless ResetTotal has supplied one
        /// since.
        /// </summary>
        public Position Total
        {
            get
            {
                if (m_Total == null) { throw new InvalidOperationException("This position collection has no total."); }
                return m_Total;
            }
        }

        public void Initialize(int length)
        {
            m_Positions = new Position[length];
            for (int i = 0; i < length; ++i)
            {
                m_Positions[i] = new Position();
            }
        }

        /// <summary>
        /// Array.CopyTo copies references, so the collection and the caller share the same Position
        /// objects.
        /// </summary>
        public void Initialize(Position[] array)
        {
            m_Positions = new Position[array.Length];
            array.CopyTo(m_Positions, 0);
        }

        public void Clear()
        {
            if (m_Total != null) { ClearPosition(m_Total); }
            foreach (var position in m_Positions) { ClearPosition(position); }
        }

        /// <summary>
        /// Returns the internal array itself, not a copy, so writes into it change the collection.
        /// </summary>
        public Position[] ToArray()
        {
            return m_Positions;
        }

        /// <summary>
        /// Each call reallocates and copies the whole array to make room for one more slot.
        /// </summary>
        public void Add(Position position)
        {
            var length = m_Positions.Length + 1;
            Array.Resize(ref m_Positions, length);
            m_Positions[length - 1] = position;
        }

        /// <summary>
        /// Passing null makes the Total getter throw from then on.
        /// </summary>
        public void ResetTotal(Position total)
        {
            m_Total = total;
        }

        private void ClearPosition(Position position)
        {
            PositionClearer.SetZerosForPosition(position);
        }
    }

}
