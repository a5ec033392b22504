Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Inherits IOrder directly, not IOrderOpen. It keeps its legs as an indexed set: AddLeg adds
    ''' one, Item(Index) reads one, RemoveLeg(Index) deletes one, and Count gives how many.
    ''' </summary>
    Public Interface IOrderOpenOptionMultileg
        Inherits IOrder
        Sub AddLeg(leg As IOrderOptionLeg)
        ''' <summary>
        ''' Parameterless overload of AddLeg, next to the one that takes a prepared IOrderOptionLeg.
        ''' </summary>
        Sub AddLeg()
        Property ClerkOverride As String
        Property CommissionOverride As Double?
        Property ContractSizeOverride As Double?
        ReadOnly Property Count As Integer
        Property HedgeType As HedgeType
        ''' <summary>
        ''' Default property, so a leg can be read as order(i). Because it is read-only, a leg
        ''' cannot be assigned through it; use RemoveLeg and AddLeg instead.
        ''' </summary>
        Default ReadOnly Property Item(Index As Integer) As IOrderOptionLeg
        Property OrderType As BridgeTraderOrderType
        Property PersonNumber As String
        Sub RemoveLeg(Index As Integer)
        Property RequestedPrice As Double?
        Property Strategy As OptionStrategies
        Property Symbol As String
        Property TimeInForce As BridgeTraderTimeInForce
        Property HedgeAmount As Integer
        Property HedgeRate As Double
        ReadOnly Property HedgeResult As IOrderResult
        ''' <summary>
        ''' HedgeBuyIndicator is nullable and can be left as Nothing.
        ''' </summary>
        Property HedgeBuyIndicator As BridgeTraderBuyIndicator?
    End Interface
End Namespace
