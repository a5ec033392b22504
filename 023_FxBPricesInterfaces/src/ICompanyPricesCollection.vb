Namespace FxBPricesInterfaces
    Public Interface ICompanyPricesCollection
        Sub Add(ByVal CompanyPrices As ICompanyPrices)
        ReadOnly Property Count As Integer
        Property ExportOptions As ExportOptionValues
        ''' <summary>
        ''' Item and Remove take an Integer position here. ICompanySettingsCollection's Item and
        ''' Remove take a model number instead.
        ''' </summary>
        Default ReadOnly Property Item(ByVal Index As Integer) As ICompanyPrices
        Property OnlyExportIDs As Boolean
        Property XMLFormat As FxBXMLFormat
        Function ExportXml() As String
        Sub ImportXml(ByVal Xml As String)
        Sub Remove(ByVal Index As Integer)
    End Interface
End Namespace
