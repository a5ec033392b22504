Namespace BridgeTraderInterfaces
    Public Interface IOrderCancel
        Inherits IOrder
        ''' <summary>
        ''' OpenTransactionNumber is a String, the same type as IOrderResult.TransactionNumber.
        ''' </summary>
        Property OpenTransactionNumber As String
    End Interface
End Namespace
