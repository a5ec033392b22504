/*
 * Outcome of an order placement. Failure is the zero value and Success is 1, and every other
 * member names a specific outcome other than success.
 */
namespace EvtaTro.Tools.Common.Services.Orders
{
    public enum OrderSuccessCode
    {
        /// <summary>
        /// Because it is first, Failure is what an unset or default code reads as.
        /// </summary>
        Failure,
        Success,
        InvalidPrice,
        InvalidStrike,
        InvalidQuantity,
        InvalidPositionType,
        InvalidCurrency,
        InvalidIndicator,
        InvalidCommission,
        InvalidFee,
        InvalidTraderType,
        PricesFailed,
        InvalidDate,
        InvalidDecimals,
        ProcessRunning,
        InsufficientFund,
        MarginDeficit,
        InvalidUnitTrade,
        InvalidSetting,
        NoAccessToGroup,
        NotInSameGroup,
        InvalidTxnType,
        STPNotFullyClosed,
        STPCannotMoveClosed,
        NoLPConfigured,
        TxnTimeout,
        TxnRejectedByLP,
        ProviderNotConnected,
        ProviderUnavailable,
        InvalidContractSize,
        NoTradeMultisiteAcct,
    }
}
