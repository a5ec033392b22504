Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Reports returns the IReportCollection that belongs to this category.
    ''' </summary>
    Public Interface IReportCategory
        ReadOnly Property Hidden As Boolean
        ReadOnly Property ID As String
        ReadOnly Property Name As String
        ReadOnly Property Reports As IReportCollection
    End Interface
End Namespace
