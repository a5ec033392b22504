/*
 * Wraps one Position and lets its fields be set by SimulatedField key, converting the untyped
 * value to each property's type; SimulatedFileManager uses it to fill positions column by column.
 */
using System;
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Utils.Simulated
{
    class PositionWrapper
    {
        private readonly Position m_Position;

        public PositionWrapper(Position position)
        {
            m_Position = position;
        }

        public Position Position
        {
            get { return m_Position; }
        }

        public object this[SimulatedField field]
        {
            set
            {
                switch (field)
                {
                    case SimulatedField.OrderNumber: 
                        m_Position.OrderNumber = Int64.Parse(value.ToString());
                        break;
                    case SimulatedField.Strike: 
                        m_Position.Strike = Convert.ToDouble(value);
                        break;
                    case SimulatedField.Qty: 
                        m_Position.Qty = Int64.Parse(value.ToString());
                        break;
                    case SimulatedField.Product: 
                        m_Position.Product = value.ToString();
                        break;
                    case SimulatedField.Tenor: 
                        m_Position.Tenor = value.ToString();
                        break;
                    case SimulatedField.FilledPrice: 
                        m_Position.FilledPrice = Convert.ToDouble(value);
                        break;
                    case SimulatedField.BuySell: 
                        m_Position.BuySell = value.ToString(); 
                        break;
                    case SimulatedField.Symbol: 
                        m_Position.Symbol = value.ToString(); 
                        break;
                    case SimulatedField.OpeningExchRate: 
                        m_Position.OpeningExchRate = Convert.ToDouble(value);
                        break;
                    case SimulatedField.ContractSize: 
                        m_Position.ContractSize = Convert.ToDouble(value);
                        break;
                    case SimulatedField.PosType: 
                        m_Position.PosType = value.ToString(); 
                        break;
                }
            }
        }
    }
}
