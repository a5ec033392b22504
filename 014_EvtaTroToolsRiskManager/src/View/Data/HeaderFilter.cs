/*
 * Gathers the current header selections, such as date, volatility and several look-up choices,
 * plus two check flags into one mutable object with no logic of its own.
 */
using System;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class HeaderFilter
    {
        public DateTime Date { get; set; }
        public double Volatility { get; set; }
        public InstrumentData Instrument { get; set; }
        public CustomerData Customer { get; set; }
        public OfficeData Office { get; set; }
        public TenorData Tenor { get; set; }
        public RiskDataTypeData RiskDataType { get; set; }
        public TradeData Trade { get; set; }
        public bool IsLastChecked { get; set; }
        public bool IsPendingChecked { get; set; }
    }
}
