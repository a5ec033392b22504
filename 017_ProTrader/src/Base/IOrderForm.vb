' Contract for order-entry forms: callers initialise one through an InitializeForm overload, then
' show it with DisplayForm.
Imports Models

Namespace Base
Public Interface IOrderForm

    Sub InitializeForm(operationType As PTOrderOperationType, Optional product As String = "", Optional customOrderSize As Integer = 0, Optional ByRef position As BridgeTraderInterfaces.IBTOpenPosition = Nothing, Optional optionType As FxBPricesInterfaces.fxbOptionType = FxBPricesInterfaces.fxbOptionType.fxbOptionVanilla, Optional strike As Double = 0.0#, Optional tenor As String = "")

    ''' <summary>
    ''' Overload taking a required spot limit price instead of position and option details.
    ''' </summary>
    Sub InitializeForm(operationType As PTOrderOperationType, requestedPriceSpotLimit As Double, Optional product As String = "", Optional customOrderSize As Integer = 0)

    Sub DisplayForm()
End Interface
End Namespace
