/*
 * One grid row: an underlying level, its volatility, and the premium at each of five date slices.
 */
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.OptionCalculator.Model.Calculations.Data
{
    public class OptionCalculatorTableRow
    {
        public double Underlying { get; set; }
        public double Volatility { get; set; }
        public double DaysToExpire0 { get; set; }
        public double DaysToExpire1 { get; set; }
        public double DaysToExpire2 { get; set; }
        public double DaysToExpire3 { get; set; }
        public double Expiration { get; set; }

        /// <summary>
        /// Maps a column index to a property, from 0 for Underlying to 6 for Expiration; indexes
        /// outside 0..6 are ignored without error, and FillTableData only passes 2..6.
        /// </summary>
        public void SetColumnValue(int index, double value)
        {
            switch (index)
            {
                case 0: Underlying = value; break;
                case 1: Volatility = value; break;
                case 2: DaysToExpire0 = value; break;
                case 3: DaysToExpire1 = value; break;
                case 4: DaysToExpire2 = value; break;
                case 5: DaysToExpire3 = value; break;
                case 6: Expiration = value; break;
            }
        }
    }
}
