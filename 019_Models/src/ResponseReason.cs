/*
 * Reason codes for a response: Fail 0 and Success 1, followed by specific validation, funding and
 * provider failures.
 */
namespace Models
{
    public enum ResponseReason : int
    {
        Fail = 0,
        Success = 1,

        InvalidPrice = 2,
        InvalidStrike = 3,
        InvalidQty = 4,
        InvalidPositionType = 5,
        InvalidCurrency = 6,
        InvalidBPIndicator = 7,
        InvalidCommission = 8,
        InvalidFee = 9,
        InvalidTraderType = 10,
        PricesFailed = 11,
        InvalidDate = 12,
        InvalidDecimals = 13,
        ProcessRunning = 14,
        InsufficienFunds = 15,
        MarginDeficitError = 16,
        InvalidUnitTrade = 17,
        /// <summary>
        /// Values jump from 17 to 24 and skip 29. Casting an unlisted number such as 20 yields a
        /// value with no name.
        /// </summary>
        NoLPConfigured = 24,
        TxnTimeout = 25,
        TxnRejectedByLP = 26,
        ProviderNotConnected = 27,
        ProviderUnavailable = 28,
        CannotPlaceTradesOnMultisiteAccount = 30,

        /// <summary>
        /// Alternate spellings share values; for example, InsufficientFunds equals
        /// InsufficienFunds, 15.
        /// </summary>
        ActionFail = Fail, ActionSuccess = Success, InvalidQuantity = InvalidQty, InvalidBuyPutIndicator = InvalidBPIndicator,
        InsufficientFunds = InsufficienFunds, MarginDeficitDiscrepency = MarginDeficitError, TransactionTimeout = TxnTimeout,
        TransactionRejectedByLP = TxnRejectedByLP
    }
}
