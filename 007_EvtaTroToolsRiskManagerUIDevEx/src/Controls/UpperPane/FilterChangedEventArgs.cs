/*
 * Event data pairing the header filter component that raised a filter change with the filter it
 * reports, both kept in readonly fields.
 */
using EvtaTro.Tools.RiskManager.View.Data;
using System;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls.UpperPane
{
    public class FilterChangedEventArgs : EventArgs
    {
        public FilterChangedEventArgs(HeaderFilterComponent origin, HeaderFilter filter)
        {
            // Both arguments are stored exactly as given; null is not rejected.
            m_Control = origin;
            m_Filter = filter;
        }

        public HeaderFilterComponent Origin { get { return m_Control; } }
        private readonly HeaderFilterComponent m_Control;

        public HeaderFilter Filter { get { return m_Filter; } }
        private readonly HeaderFilter m_Filter;
    }
}
