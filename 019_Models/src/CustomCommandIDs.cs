/*
 * Command identifiers numbered from 10: CreateOrder is 10, CloseOrder 11, up to ShowOpenPositions
 * at 15.
 */
namespace Models
{
    public enum CustomCommandIDs : int
    {
        CreateOrder = 10, CloseOrder, StopPrice, LimitPrice, PriceBarSelection, ShowOpenPositions
    }
}
