Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Read-only outcome of one order. Success and SuccessCode sit beside ExceptionMessage, and
    ''' every transaction and order number here is a String.
    ''' </summary>
    Public Interface IOrderResult
        ReadOnly Property BuyIndicator As BridgeTraderBuyIndicator
        ReadOnly Property MultilegID As String
        ''' <summary>
        ''' ClientOrderID has the same String type as IOrder.ClientOrderID. MultilegID is also a
        ''' String.
        ''' </summary>
        ReadOnly Property ClientOrderID As String
        ReadOnly Property ActivitySuccessText As String
        ReadOnly Property ExceptionMessage As String
        ReadOnly Property LiquidityProvider As String
        ReadOnly Property PrimeBroker As String
        ReadOnly Property DecimalPlaces As Integer
        ReadOnly Property GroupOpenTransactionNumber As String
        ReadOnly Property GroupTransactionNumber As String
        ReadOnly Property ProcessIndicator As BridgeTraderProcessIndicator
        ''' <summary>
        ''' The minimum and maximum requested values are Doubles, and DecimalPlaces is an Integer
        ''' count.
        ''' </summary>
        ReadOnly Property RequestedMaximumValue As Double
        ReadOnly Property RequestedMinimumValue As Double
        ReadOnly Property SettledPrice As Double
        ReadOnly Property Success As Boolean
        ReadOnly Property SuccessCode As Integer
        ReadOnly Property TransactionNumber As String
        ReadOnly Property ValidStrikeCode As Integer
        ReadOnly Property Currency As String
        ReadOnly Property PersonNumber As String
        ReadOnly Property OpenOrderNumber As String
    End Interface
End Namespace
