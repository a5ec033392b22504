/*
 * Plain data holders: PositionData is a snapshot of one option row, with its direction, quantity,
 * strike, type, price and either a tenor name or an expiry date. SAMValues groups four per-symbol
 * numbers kept by the view model.
 */
using System;
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.MarginCalculator.Model.Data
{
    public class PositionData
    {
        public double Strike { get; set; }
        public BuySell BuySell { get; set; }
        public int Quantity { get; set; }
        public string Tenor { get; set; }
        public DateTime Expiry { get; set; }
        public Types Type { get; set; }
        public double Last { get; set; }
    }
    
    public class SAMValues
    {
        public double ContractSize { get; set; }
        public double MarginPercent { get; set; }
        public double InterestLong { get; set; }
        public double InterestShort { get; set; }
    }
}
