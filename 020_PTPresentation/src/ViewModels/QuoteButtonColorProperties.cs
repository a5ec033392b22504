/*
 * Names the color slots of a quote button: top and bottom backgrounds for the plain, show-ticket,
 * double-click and click states, price-up and price-down flash colors, an RFS background, and pay
 * and receive text. The first 14 members take 0 to 13, and the rest are aliases.
 */
namespace PTPresentation.ViewModels
{
    public enum QuoteButtonColorProperties
    {
        QuoteButtonTopBackgroundColor,
        QuoteButtonBottomBackgroundColor,
        QuoteButtonFlashPriceUpColor,
        QuoteButtonFlashPriceDownColor,
        QuoteButtonRfsTopBackgroundColor,
        QuoteButtonRfsBottomBackgroundColor,
        QuoteButtonPayMainTextColor,
        QuoteButtonReceiveMainTextColor,
        QuoteButtonShowTicketTopBackgroundColor,
        QuoteButtonShowTicketBottomBackgroundColor,
        QuoteButtonDblClickTopBackgroundColor,
        QuoteButtonDblClickBottomBackgroundColor,
        QuoteButtonClickTopBackgroundColor,
        QuoteButtonClickBottomBackgroundColor,
        /// <summary>
        /// The aliases rename these slots by role. BackgroundInvalidTopColor is 4, the RFS top
        /// color, and ForegroundBidButtonColor and ForegroundOfferButtonColor are 6 and 7, the pay
        /// and receive text. Enum.Parse accepts names only as spelled here, BackgrounOne included.
        /// </summary>
        BackgroundTopColor = QuoteButtonTopBackgroundColor,
        BackgroundBottomColor = QuoteButtonBottomBackgroundColor,
        BackgroundShowTicketTopColor = QuoteButtonShowTicketTopBackgroundColor,
        BackgroundShowTicketBottomColor = QuoteButtonShowTicketBottomBackgroundColor,
        BackgroundDblClickTopColor = QuoteButtonDblClickTopBackgroundColor,
        BackgroundDblClickBottomColor = QuoteButtonDblClickBottomBackgroundColor,
        BackgrounOneClickTopColor = QuoteButtonClickTopBackgroundColor,
        BackgrounOneClickBottomColor = QuoteButtonClickBottomBackgroundColor,
        ForegroundPriceIncreased = QuoteButtonFlashPriceUpColor,
        ForegroundPriceDecreased = QuoteButtonFlashPriceDownColor,
        BackgroundInvalidTopColor = QuoteButtonRfsTopBackgroundColor,
        BackgroundInvalidBottomColor = QuoteButtonRfsBottomBackgroundColor,
        ForegroundBidButtonColor = QuoteButtonPayMainTextColor,
        ForegroundOfferButtonColor = QuoteButtonReceiveMainTextColor
    }
}
