using FxBPricesInterfaces;

namespace Models
{
    public static class OptionQuoteExtensions
    {
        /// <summary>
        /// In the money when exercising now against the given price side is worth something.
        /// </summary>
        public static bool InTheMoney(this IOptionQuote optionQuote, PriceValueTypes priceType)
        {
            return optionQuote.SpotIntrinsicValue(priceType) > 0;
        }
    }
}
