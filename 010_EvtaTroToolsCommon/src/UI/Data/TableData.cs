/*
 * Growable list of rows, each of a type with a parameterless constructor, serving as a table
 * model. Rows can be appended, replaced as a whole, or resized. Growing adds default-constructed
 * rows at the end, and shrinking drops rows from the end.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace EvtaTro.Tools.Common.UI.Data
{
    public class TableData<TRow> where TRow: new()
    {
        protected readonly IList<TRow> m_Rows = new List<TRow>();
        
        public bool IsEmpty
        {
            get { return m_Rows.Count == 0; }
        }

        /// <summary>
        /// The getter returns a copy. The setter clears the list, then copies the given items in
        /// order.
        /// </summary>
        public TRow[] Rows
        {
            get { return m_Rows.ToArray(); }
            set
            {
                m_Rows.Clear();
                foreach (var row in value)
                {
                    m_Rows.Add(row);
                }
            }
        }

        public void AddRow(TRow row)
        {
            m_Rows.Add(row);
        }

        /// <summary>
        /// Example: with 5 rows, Resize(3) removes indices 4 and then 3, leaving the first three
        /// rows. Resize(7) on 5 rows appends two new TRow() instances.
        /// </summary>
        public void Resize(int length)
        {
            if (m_Rows.Count == length)
            {
                return;
            }
            
            // More rows needed
            if (m_Rows.Count < length)
            {
                var increment = length - m_Rows.Count;
                for (int i = 0; i < increment; ++i)
                {
                    m_Rows.Add(new TRow());
                }
                return;
            }
            
            // More rows than needed
            var lastRow = m_Rows.Count - 1;
            var delta = m_Rows.Count - length;
            for (int i = 0; i < delta; ++i)
            {
                m_Rows.RemoveAt(lastRow - i);
            }
        }
    }
}
