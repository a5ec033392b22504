/*
 * Carries what the calculator needs for one request and what it returns. The input holds the
 * selected row's fields, the header spot row's price, quantity and direction, and a snapshot of
 * every position row. The output holds whichever of Premium or Margin the called method filled in.
 */
using System;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.MarginCalculator.Model.Data;

namespace EvtaTro.Tools.MarginCalculator.Model.Calculations
{
    public class MarginCalculatorInput
    {
        public string Symbol { get; set; }
        public double Conversion { get; set; }
        public bool IsUnitTrade { get; set; }
        public BuySell BuySell { get; set; }
        public string Tenor { get; set; }
        public DateTime Expiry { get; set; }
        public Types Type { get; set; }
        public double Strike { get; set; }
        public int  Quantity { get; set; }
        public double Last { get; set; }
        public double HeaderLast { get; set; }
        public int  HeaderQuantity { get; set; }
        public BuySell HeaderBuySell { get; set; }
        public SAMValues SAMValues { get; set; }
        /// <summary>
        /// CalculateMargin reads entries 0 to 3, so this array needs at least four elements.
        /// </summary>
        public PositionData[] PositionData { get; set; }
    }

    public class MarginCalculatorOutput
    {
        public double Premium { get; set; }
        public double Margin { get; set; }
    }
}
