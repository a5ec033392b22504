/*
 * Table of premium rows with four extra caption values, one per date column;
 * CreateOptionCalculatorTable fills indexes 0 to 3, and any other index throws
 * IndexOutOfRangeException from the fixed-size array.
 */
using EvtaTro.Tools.OptionCalculator.Model.Calculations.Data;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.OptionCalculator.Model.Calculations.Data
{
    public class OptionCalculatorTable : TableData<OptionCalculatorTableRow>
    {
        public void SetDaysToExpireForColumnCaption(int columnIndex, double daysToExpire)
        {
            m_DaysToExpireForColumnCaption[columnIndex] = daysToExpire;
        }

        public double GetDaysToExpireForColumnCaption(int columnIndex)
        {
            return m_DaysToExpireForColumnCaption[columnIndex];
        }

        private readonly double[] m_DaysToExpireForColumnCaption = new double[4];
        
    }
}
