/*
 * Order operation kinds with nine distinct values, openBuyOption 0 through changePending 8. Every
 * later name is an alias mapped onto one of those nine.
 */
namespace Models
{
    public enum PTOrderOperationType : int
    {
        openBuyOption, openBuyCash, openSellOption, openSellCash, openBuyOrSellOption, openBuyOrSellCash, openBuyOrSellAny, close, changePending,

        /// <summary>
        /// Aliases are bound by value alone. For example, closeCash and Straddle both equal
        /// openBuyOption (0), so they cannot be told apart at run time, and ToString may return any
        /// name that shares the value.
        /// </summary>
        pt_buy = openBuyCash, pt_short_sell = openSellCash, pt_buy_and_sell = openBuyOrSellCash, pt_long_sell = openBuyOption,
        pt_sell = openSellOption, pt_sell_and_buy = openBuyOrSellOption, pt_price_quote = openBuyOrSellAny, pt_close = close, pt_change = changePending,
        openCash = openBuyCash, openCallorPut = openSellCash, openCashorCallPut = openBuyOrSellCash, closeCash = openBuyOption,
        closeCallorPut = openSellOption, closeCashorCallPut = openBuyOrSellOption, openOrder = openBuyOrSellAny, closeOption = close, changeOption = changePending,
        otOrderSpot = openBuyCash, otOrderSell = openSellCash, otOrderBuySellLimit = openBuyOrSellCash, otOrderBuySellOption = openBuyOption,
        otOrderToSell = openSellOption, otOrderBuySellStop = openBuyOrSellOption, otOrderBuySellDeal = openBuyOrSellAny, otOrderToPosition = close, otOrderToClose = changePending,
        OrderEntry_Swap = openBuyCash, OrderEntry_VWAP = openSellCash, OrderEntry_Straddle = openBuyOrSellCash, OrderEntry_OneCancelTheOther = openBuyOption,
        OrderEntry_Vanilla = openSellOption, OrderEntry_Strangle = openBuyOrSellOption, OrderEntry_SpecialOrder = openBuyOrSellAny, OrderEntry_CloseTrade = close, OrderEntry_CancelTrade = changePending,
        Buy = openBuyCash, Sell = openSellCash, Straddle = openBuyOption, Strangle = openSellOption,
        PTOrderOpBuy = openBuyOption, PTOrderOpSell = openSellOption, PTOrderOpStrangle = openBuyOrSellOption, CanDeal = openBuyOrSellOption, ExecuteOption = openBuyOrSellOption,
        Cash = openBuyOrSellCash, ptPlaceSpotMarketOrder = openBuyOrSellCash, ptBookMarketOption = openBuyOrSellOption,
        TOTAL_PREMIUM_CASH = openBuyOrSellCash, TOTAL_PREMIUM_OPTION = openBuyOrSellOption, TOTAL_PREMIUM_CASH_OPTION = openBuyOrSellAny, OpenCloseOperationOpen = openBuyOrSellAny,
        /// <summary>
        /// Every name on this line equals close, value 7.
        /// </summary>
        Close = close, CloseTrade = close, PTOrderOperationClose = close, OpenClosePosition = close, OpenCloseOperationClose = close, ChangeOrCloseOptionPosition = close, PARTIAL = close, Kill = close,
        /// <summary>
        /// Every name on this line and the next equals changePending, value 8.
        /// </summary>
        Replace = changePending, Modify = changePending, PTOrderOperationOptionExercise = changePending, OpenKnockoutPosition = changePending, OpenCloseOperationRevClose = changePending,
        CancelOptionOrder = changePending, ADD_TO_ORDER = changePending, Fire = changePending, Unwind = changePending
    } ;
}
