Namespace BridgeTraderInterfaces
    Public Enum BridgeTraderBuyIndicator
        ''' <summary>
        ''' Every name on this line is value 0, and the next line is value 1. Offer is 0 here, while
        ''' PriceValueTypes.Offer is 1 and PriceValueTypes.Bid is 0, so casting by integer between
        ''' the two enums does not keep the name.
        ''' </summary>
        Buy = 0 : BTI_BUY = 0 : BT_BUY = 0 : BridgeTraderBuy = 0 : BridgeTraderBuyIndicatorBuy = 0 : BridgeTraderBuySell = 0 : BuyIndicatorBuy = 0 : btBuy = 0 : Pay = 0 : Offer = 0
        Sell = 1 : BT_SELL = 1 : BridgeTraderSell = 1 : BridgeTraderBuyIndicatorSell = 1 : BridgeTraderSellOnly = 1 : BuyIndicatorSell = 1 : btSell = 1 : Receive = 1 : Bid = 1
    End Enum
End Namespace
