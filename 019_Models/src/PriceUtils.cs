namespace Models
{
    public class PriceUtils
    {
        private PriceUtils()
        {
        }

        /// <summary>
        /// Returns price minus the scaled pips; pips are divided by 10 once per Precision digit.
        /// Example: Precision 4, price 1.2345 and 5 pips give 1.2340.
        /// </summary>
        public static double Add(Instrument instrument, double price, double pips)
        {
            // Logic change: Prices received from the price feed shouldn't be rounded at any point, but
            // rounding can happen on the price box level and when a deal ticket is populated

            for (uint i = instrument.Precision; i > 0; --i)
            {
                pips /= 10.0;
            }

            return price - pips;
        }
    }

}
