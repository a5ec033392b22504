namespace Models
{
    /// <summary>
    /// A price split for display into its major figures, the pips and the fractional pip.
    /// </summary>
    public struct SegmentedPrice
    {
        public SegmentedPrice(string major, string minor, string fraction, PriceDirection direction)
        {
            priceMajor = major;
            priceMinor = minor;
            priceFraction = fraction;
            Direction = direction;
        }

        public string priceMajor { get; }
        public string priceMinor { get; }
        public string priceFraction { get; }
        public PriceDirection Direction { get; }
    }
}
