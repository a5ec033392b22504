Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' The settable members hold order details such as numbers, prices and time in force. The is...
    ''' flags, TotalQuantity, PnL and Book are read-only.
    ''' </summary>
    Public Interface IBTPosition
        ReadOnly Property PnL As Double
        ReadOnly Property BaseCurrency As String
        ReadOnly Property Multiplier As Double
        ''' <summary>
        ''' Settable reference to an IBridgeTrader instance, assigned by whoever builds the
        ''' position.
        ''' </summary>
        Property BTL As IBridgeTrader
        Property AccountNumber As String
        ReadOnly Property isDemo As Boolean
        ReadOnly Property MaxAccountLastUpdated As Date
        Property ContractSize As Double
        Property Cost As Double
        Property OpenExchangeRate As Double
        Property CloseExchangeRate As Double
        Property ExpirationDate As DateTime
        Property Fees As Double
        ''' <summary>
        ''' Filled and OpenFilled are Double, while Quantity below is Long. Comparing them mixes
        ''' integer and floating values.
        ''' </summary>
        Property Filled As Double
        Property OpenFilled As Double
        ''' <summary>
        ''' There are three order-number slots (plain, limit and stop), each with a Group variant.
        ''' All six are Long.
        ''' </summary>
        Property GroupLimitOrderNumber As Long
        Property GroupOrderNumber As Long
        Property GroupStopOrderNumber As Long
        ''' <summary>
        ''' isBuy/isSell, isCall/isPut, isOpen/isClose and the status flags are separate read-only
        ''' Booleans. The interface itself does not force any pair to be exclusive.
        ''' </summary>
        ReadOnly Property isBuy As Boolean
        ReadOnly Property isCall As Boolean
        ReadOnly Property isCancelled As Boolean
        ReadOnly Property isClose As Boolean
        ReadOnly Property isOpen As Boolean
        ReadOnly Property isOption As Boolean
        ReadOnly Property isForward As Boolean
        ReadOnly Property isFilled As Boolean
        ReadOnly Property isPending As Boolean
        ReadOnly Property isPut As Boolean
        ReadOnly Property isSell As Boolean
        ReadOnly Property isSpot As Boolean
        ''' <summary>
        ''' The Limit fields here and the Stop fields below form matching sets: order number,
        ''' quantity available, requested price and time in force.
        ''' </summary>
        Property LimitOrderNumber As Long
        Property LimitQuantityAvailable As Long
        Property LimitRequestedPrice As Double
        Property LimitTimeInForce As BridgeTraderTimeInForce
        Property OrderDate As DateTime
        Property OrderNumber As Long
        Property ClientOrderID As String
        Property OrderType As BridgeTraderOrderType
        Property PositionNumber As Long
        Property Product As String
        Property Quantity As Long
        ''' <summary>
        ''' RequestedPrice is Double?, so it can be Nothing. LimitRequestedPrice and
        ''' StopRequestedPrice are plain Double and always hold a number.
        ''' </summary>
        Property RequestedPrice As Double?
        Property StopOrderNumber As Long
        Property StopQuantityAvailable As Long
        Property StopRequestedPrice As Double
        Property StopTimeInForce As BridgeTraderTimeInForce
        Property Strike As Double
        Property Strategy As OptionStrategies
        Property Barrier As Double
        Property TimeInForce As BridgeTraderTimeInForce
        ReadOnly Property TransactionType As BridgeTraderTxnTypes
        Property LPOrderId As String
        ''' <summary>
        ''' TotalQuantity is a read-only Double, separate from the settable Long Quantity.
        ''' </summary>
        ReadOnly Property TotalQuantity As Double
        ReadOnly Property CashRoundingLength As Integer
        ReadOnly Property Book As BridgeTraderBookType
    End Interface
End Namespace
