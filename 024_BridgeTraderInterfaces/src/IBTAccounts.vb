Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Looks up an IBTAccount by its String number. It inherits IDisposable, so whoever holds it
    ''' must dispose it, for example with a Using block.
    ''' </summary>
    Public Interface IBTAccounts
        Inherits IDisposable
        Function GetAccount(ByVal accountNumber As String) As IBTAccount
    End Interface
End Namespace
