namespace Models
{
    public enum PTOrderOperationType : int
    {
        /// <summary>
        /// Members take implicit values from 0 in order, so inserting one renumbers every member
        /// after it.
        /// </summary>
        openBuyOption, openBuyCash, openSellOption, openSellCash, openBuyOrSellOption, openBuyOrSellCash, openBuyOrSellAny, close, changePending
    } ;
}
