/*
 * Carries one calculated position to event handlers, together with the grid row it belongs to, its
 * position type and whether it is a summary row. The fields are readonly and are set once in the
 * constructor.
 */
using System;
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.RiskManager.Model.Data.Positions
{
    public class PositionCalculatedEventArgs : EventArgs
    {
        private readonly int m_RowIndex;
        private readonly Position m_Position;
        private readonly PositionType m_PositionType;
        private readonly bool m_IsSummaryPosition;

        /// <summary>
        /// Ordinary rows use this overload, which sets isSummaryPosition to false.
        /// </summary>
        public PositionCalculatedEventArgs(int rowIndex, Position position, PositionType positionType)
            :this(rowIndex, position, positionType, false)
        {
        }

        public PositionCalculatedEventArgs(int rowIndex, Position position, PositionType positionType, bool isSummaryPosition)
        {
            m_RowIndex = rowIndex;
            // Stores whatever position.Clone() returns rather than the reference the caller passed
            // in.
            m_Position = position.Clone();
            m_PositionType = positionType;
            m_IsSummaryPosition = isSummaryPosition;
        }

        public PositionType PositionType { get { return m_PositionType; } }

        public int RowIndex { get { return m_RowIndex; } }

        public Position Position { get { return m_Position; } }

        public bool IsSummaryPosition { get { return m_IsSummaryPosition; } }
    }
}
