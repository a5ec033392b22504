// Server stand-in (BridgeTrader site, remoting and prices services): Garman-Kohlhagen premiums for the options it fills.
using System;

namespace BridgeTraderServer
{
    public static class Pricing
    {
        /// <summary>Premium per unit of the first currency; t in years, rates and volatility as fractions.</summary>
        public static double Premium(bool put, double spot, double strike, double t, double vol, double rd, double rf)
        {
            if (strike <= 0) strike = spot;
            var sq = vol * Math.Sqrt(t);
            var d1 = (Math.Log(spot / strike) + (rd - rf + vol * vol / 2) * t) / sq;
            var d2 = d1 - sq;
            return put
                ? strike * Math.Exp(-rd * t) * N(-d2) - spot * Math.Exp(-rf * t) * N(-d1)
                : spot * Math.Exp(-rf * t) * N(d1) - strike * Math.Exp(-rd * t) * N(d2);
        }

        static double N(double x)
        {
            var k = 1 / (1 + 0.2316419 * Math.Abs(x));
            var p = 1 - Math.Exp(-x * x / 2) / Math.Sqrt(2 * Math.PI) * k * (0.319381530 + k * (-0.356563782 + k * (1.781477937 + k * (-1.821255978 + k * 1.330274429))));
            return x >= 0 ? p : 1 - p;
        }

        /// <summary>Days of a tenor such as 1D, 2W, 3M, 1Y; a fixed-expiry name (1MF) as its tenor.</summary>
        public static double TenorDays(string tenor)
        {
            tenor = tenor?.TrimEnd('F', 'f');
            if (string.IsNullOrEmpty(tenor) || !int.TryParse(tenor.Substring(0, tenor.Length - 1), out var n)) return 30;
            switch (char.ToUpperInvariant(tenor[tenor.Length - 1]))
            {
                case 'D': return n;
                case 'W': return 7 * n;
                case 'Y': return 365 * n;
                default: return 30.4 * n;
            }
        }
    }
}
