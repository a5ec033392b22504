/*
 * Abstract base for option pricing formulas. It stores option type, underlying, strike, days to
 * expiry, volatility, risk-free rate and FX rate once in readonly fields, exposes them to
 * subclasses through protected getters, and leaves CalculateValue to them. It also supplies static
 * normal-distribution helpers callable without an instance.
 */
using System;
using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.Common.Formulas
{
    /// <summary>
    /// Base Formula class
    /// </summary>
    public abstract class Formula
    {
        private readonly Types m_Type;
        private readonly double m_Underlying;
        private readonly double m_Strike;
        private readonly double m_DaysToExpire;
        private readonly double m_Volatility;
        private readonly double m_RiskFreeRate;
        private readonly double m_FxRate;

        protected Formula(Types type, double underlying, double strike,
            double daysToExpire, double volatility, double riskFreeRate, double fxRate)
        {
            m_Type = type;
            m_Underlying = underlying;
            m_Strike = strike;
            m_DaysToExpire = daysToExpire;
            m_Volatility = volatility;
            m_RiskFreeRate = riskFreeRate;
            m_FxRate = fxRate;
        }

        protected Types Type
        {
            get { return m_Type; }
        }

        protected double Underlying
        {
            get { return m_Underlying; }
        }

        protected double Strike
        {
            get { return m_Strike; }
        }

        protected double DaysToExpire
        {
            get { return m_DaysToExpire; }
        }

        protected double Volatility
        {
            get { return m_Volatility; }
        }

        protected double RiskFreeRate
        {
            get { return m_RiskFreeRate; }
        }

        protected double FxRate
        {
            get { return m_FxRate; }
        }

        /// <summary>
        /// Returns zero when the absolute value of x is 10 or more, otherwise the constant times
        /// exp(-x²/2), which peaks at x = 0.
        /// </summary>
        public static double NormPDF(double x)
        {
            var value = 0.0;

            if (Math.Abs(x) >= 10.0D)
                return value;
            return 0.3989423*Math.Exp(-Math.Pow(x, 2.0D)/2.0D);
        }

        /// <summary>
        /// Polynomial approximation in t evaluated by Horner steps, with z at or beyond plus or
        /// minus 10 clamped to 1 or 0. Both branches build the same t for z and -z, so NormCDF(z) +
        /// NormCDF(-z) = 1. Worked at z = 0: t = 1, z_b ends at -0.50001014, and the result is
        /// 0.50001014.
        /// </summary>
        public static double NormCDF(double z)
        {
            var value = 0.0;

            if (z >= 10.0D)
                value = 1.0D;

            var t = 0.0;
            var z_b = 0.0;

            if (z > 0.0D && z < 10.0D)
            {
                t = 4.3170082787/(4.3170082787 + z);
                z_b = 0.72657606 + t*-0.53070257;
                z_b = -0.71070693 + t*z_b;
                z_b = 0.14223809 + t*z_b;
                z_b = -0.12741479 + t*z_b;
                z_b = t*z_b;
                value = 1.0D + Math.Exp(-Math.Pow(z, 2.0D)/2.0D)*z_b;
            }

            if (z > -10.0D && z <= 0.0D)
            {
                t = 4.3170082787/(4.3170082787 - z);
                z_b = 0.72657606 + t*-0.53070257;
                z_b = -0.71070693 + t*z_b;
                z_b = 0.14223809 + t*z_b;
                z_b = -0.12741479 + t*z_b;
                z_b = t*z_b;
                value = -Math.Exp(-Math.Pow(z, 2.0D)/2.0D)*z_b;
            }

            if (z <= -10.0D)
                value = 0.0D;

            return value;
        }

        /// <summary>
        /// Each subclass computes its result from the protected inputs above.
        /// </summary>
        public abstract double CalculateValue();
    }
}
