/*
 * Mutable row describing one position: order and customer data, instrument, fill and cost figures,
 * and three sets of risk values without suffix and with Platform and Today suffixes. Setting Tenor
 * also sets Expiry when the text parses as a date. FilledOrderNumber derives a transaction number
 * from an attached bridge order, and Clone makes the shallow copies PositionsProvider hands out.
 */
using System;
using BridgeTraderInterfaces;

namespace EvtaTro.Tools.Common.Data
{
    public class Position
    {
        public long OrderNumber { get; set; }

        public DateTime OrderDate { get; set; }

        public long CustomerNumber { get; set; }

        public string Product { get; set; }

        public DateTime Expiry { get; set; }

        /// <summary>
        /// Backing field for Tenor; TenorName is a separate property and is not updated along with
        /// it.
        /// </summary>
        private string m_TenorString;

        public string TenorName { get; set; }

        public string BuySell { get; set; }

        public string PosType { get; set; }

        public long Qty { get; set; }

        public double Strike { get; set; }

        public double FilledPrice { get; set; }

        public double TotalFees { get; set; }

        public double TotalCost { get; set; }

        public double ContractSize { get; set; }

        public double OpeningExchRate { get; set; }

        public string SortKey { get; set; }

        public double Volatility { get; set; }
        public double Offset { get; set; }
        public string OffsetType { get; set; }
        public double Delta { get; set; }
        public double Gamma { get; set; }
        public double Theta { get; set; }
        public double Vega { get; set; }
        public double Premium { get; set; }
        public double Intrinsic { get; set; }
        public double ProfitLoss { get; set; }

        public double IncPremium { get; set; }
        public double IncPL { get; set; }

        public double RequiredMargin { get; set; }
        public double DollarDelta { get; set; }
        public bool Pending { get; set; }

        public string Symbol { get; set; }
        public string Tenor
        {
            get { return m_TenorString; }
            // Parses with the current culture; on success Expiry is overwritten, while a tenor
            // code that is not a date leaves Expiry unchanged. Because of this, assigning Expiry
            // after Tenor wins over the parsed value.
            set
            {
                m_TenorString = value;
                DateTime dt;
                if (DateTime.TryParse(m_TenorString, out dt))
                {
                    Expiry = dt;
                }
            }
        }

        public IBTOpenPosition BTOpenPosition { get; set; }

        public bool HasErrors { get; set; }

        public int SymbolPriceDecimalPlaces { get; set; }
        public int SymbolStrikeDecimalPlaces { get; set; }

        public double DeltaPlatform { get; set; }
        public double GammaPlatform { get; set; }
        public double ThetaPlatform { get; set; }
        public double VegaPlatform { get; set; }
        public double PremiumPlatform { get; set; }
        public double IntrinsicPlatform { get; set; }
        public double ProfitLossPlatform { get; set; }

        public double DeltaToday { get; set; }
        public double GammaToday { get; set; }
        public double ThetaToday { get; set; }
        public double VegaToday { get; set; }
        public double PremiumToday { get; set; }
        public double IntrinsicToday { get; set; }
        public double ProfitLossToday { get; set; }
        public bool Stop { get; set; }
        public bool Limit { get; set; }
        public double OrderPrice { get; set; }

        private IOrder m_btOrder;

        /// <summary>
        /// Write-only; the order is read back only through FilledOrderNumber.
        /// </summary>
        public IOrder BTOrder
        {
            set { m_btOrder = value; }
        }

        /// <summary>
        /// Null when no order is attached, and -1 when the order has no execution result or it did
        /// not succeed. A successful result whose TransactionNumber is not an integer gives 0,
        /// since TryParse overwrites the -1.
        /// </summary>
        public int? FilledOrderNumber
        {
            get
            {
                if (m_btOrder == null)
                    return null;

                int filledOrderNumber = -1;
                if (m_btOrder != null &&
                    m_btOrder.ExecutionResult != null &&
                    m_btOrder.ExecutionResult.Success)
                {
                    int.TryParse(m_btOrder.ExecutionResult.TransactionNumber, out filledOrderNumber);
                }

                return filledOrderNumber;
            }
        }

        /// <summary>
        /// MemberwiseClone copies field values only, so the clone shares BTOpenPosition and the
        /// attached order object with the original.
        /// </summary>
        public Position Clone()
        {
            return (Position)MemberwiseClone();
        }
    }
}
