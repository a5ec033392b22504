/*
 * Abstract base for a second family of pricing formulas whose inputs are a bid and an ask instead
 * of a single underlying, plus exercise price, days to expiry, volatility, interest and yield
 * rates and a spread. All values are fixed in readonly fields at construction and reach subclasses
 * only through protected getters; subclasses implement CalculateValue. It does not derive from
 * Formula and has no normal-distribution helpers of its own.
 */
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.Common.Formulas
{
    public abstract class FormulaEx
    {
        private readonly Types m_Type;
        private readonly double m_Bid;
        private readonly double m_Ask;
        private readonly double m_Exercise;
        private readonly double m_DaysToExpire;
        private readonly double m_Volatility;
        private readonly double m_InterestRate;
        private readonly double m_YieldRate;
        private readonly double m_Spread;

        protected FormulaEx(Types type, double bid,double ask,double exercise,double daysToExpire,double volatility, double interestRate,double yieldRate,double spread)
        {
            m_Type = type;
            m_Bid = bid;
            m_Ask = ask;
            m_Exercise = exercise;
            m_DaysToExpire = daysToExpire;
            m_Volatility = volatility;
            m_InterestRate = interestRate;
            m_YieldRate = yieldRate;
            m_Spread = spread;
        }

        public abstract double CalculateValue();

        protected Types Type { get { return m_Type; } }
        protected double Bid { get { return m_Bid; } }
        protected double Ask { get { return m_Ask; } }
        protected double Exercise { get { return m_Exercise; } }
        protected double DaysToExpire { get { return m_DaysToExpire; } }
        protected double Volatility { get { return m_Volatility; } }
        protected double InterestRate { get { return m_InterestRate; } }
        protected double YieldRate { get { return m_YieldRate; } }
        protected double Spread { get { return m_Spread; } }
    }
}
