/*
 * Declares a factory that builds order objects from plain parameters: open spot orders, open
 * option orders, close orders and cancel orders. Each open-order kind has two overloads, one with
 * a commission argument and one without. The option overloads also take a strike, option type,
 * expiry date and hedge type.
 */
using System;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;

namespace EvtaTro.ProTrader.Model.Interfaces
{
    public interface ICreateOrder
    {
        IOrderOpenSpot GetOpenSpotOrder(BridgeTraderBuyIndicator buyIndicator, BridgeTraderOrderType orderType, BridgeTraderTimeInForce timeInForce, string symbol, double? requestPrice, int quantity, Int64 personNumber, double commission);
        IOrderOpenSpot GetOpenSpotOrder(BridgeTraderBuyIndicator buyIndicator, BridgeTraderOrderType orderType, BridgeTraderTimeInForce timeInForce, string symbol, double? requestPrice, int quantity, Int64 personNumber);
        IOrderOpenOption GetOpenOptionOrder(BridgeTraderBuyIndicator buyIndicator, BridgeTraderOrderType orderType, BridgeTraderTimeInForce timeInForce, string symbol, double? requestPrice, int quantity, Int64 personNumber, double strike, BridgeTraderOptionType optionType, DateTime expireDate, double commission, HedgeType hedgeType);
        IOrderOpenOption GetOpenOptionOrder(BridgeTraderBuyIndicator buyIndicator, BridgeTraderOrderType orderType, BridgeTraderTimeInForce timeInForce, string symbol, double? requestPrice, int quantity, Int64 personNumber, double strike, BridgeTraderOptionType optionType, DateTime expireDate, HedgeType hedgeType);
        /// <summary>
        /// Close and cancel orders refer to an existing order by its int orderNumber instead of a
        /// symbol. As with the open overloads, requestPrice is nullable, so a caller may pass null.
        /// </summary>
        IOrderClose GetCloseOrder(int quantity, int orderNumber, double? requestPrice, double commission, BridgeTraderOrderType orderType, BridgeTraderTimeInForce timeInForce);
        IOrderCancel GetCancelOrder(int orderNumber);
    }
}
