/*
 * Collects the premium curves of one chart in insertion order; AddSeries appends to the list, and
 * the Series setter clears it before copying in the given series.
 */
using System.Collections.Generic;
using System.Linq;

namespace EvtaTro.Tools.OptionCalculator.Model.Calculations.Data
{
    public class OptionCalculatorChart
    {
        public OptionCalculatorSeries[] Series
        {
            get
            {
                // Returns a new array on each call, holding the same series objects.
                return m_Series.ToArray();
            }
            set
            {
                m_Series.Clear();
                foreach (var series in value)
                {
                    m_Series.Add(series);
                }
            }
        }
        private readonly IList<OptionCalculatorSeries> m_Series = new List<OptionCalculatorSeries>();

        public void AddSeries(OptionCalculatorSeries series)
        {
            m_Series.Add(series);
        }
    }
}
