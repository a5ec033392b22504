Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Read-only profile of a person. PersonNumber is a String here, while
    ''' accountInfoStruct.PersonNumber and IBTRemotingClient.PersonMarginUpdate use Integer, so code
    ''' that links them must convert.
    ''' </summary>
    Public Interface IBridgeTraderPerson
        ''' <summary>
        ''' The commission depends on a BridgeTraderCommissionType argument, which is why it is a
        ''' function rather than a property.
        ''' </summary>
        Function DefaultCommission(ByVal commType As BridgeTraderCommissionType) As Double
        ReadOnly Property Broker As String
        ReadOnly Property Clerk As String
        ReadOnly Property Fee As Double
        ReadOnly Property FirstName As String
        ReadOnly Property LastName As String
        ReadOnly Property MiddleName As String
        ReadOnly Property OfficeNumber As String
        ReadOnly Property PersonLevel As Integer
        ReadOnly Property PersonNumber As String
        ReadOnly Property PersonType As BridgeTraderPersonTypes
        ReadOnly Property Suffix As String
        ReadOnly Property Title As String
        ReadOnly Property Email As String
    End Interface
End Namespace
