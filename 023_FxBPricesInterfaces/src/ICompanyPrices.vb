Namespace FxBPricesInterfaces
    Public Interface ICompanyPrices
        ''' <summary>
        ''' ConfiguredTenors is read-only, while Settings, which has the same ICompanySettings type,
        ''' can be replaced.
        ''' </summary>
        ReadOnly Property ConfiguredTenors As ICompanySettings
        Property ExportOptions As ExportOptionValues
        Property UseSettingsModel As Integer
        Property Prices As IPrices
        Property Settings As ICompanySettings
        Property SettingsModels As ICompanySettingsCollection
        ReadOnly Property Symbol As ISymbol
        Property XMLFormat As FxBXMLFormat
        Function ExportXml() As String
        ''' <summary>
        ''' ExportXmlDiff compares against another ICompanyPrices. ICompanySettings,
        ''' ICompanySettingsCollection and IPricesSettings declare the same export, diff, import and
        ''' merge set.
        ''' </summary>
        Function ExportXmlDiff(ByVal CompanyPrices As ICompanyPrices) As String
        Sub ImportXml(ByVal Xml As String)
        Sub ImportXmlMerge(ByVal Xml As String)
        Property GUID As Guid
        Property AccountNumber As String
        Function CloneForAccount(ByVal AccountNumber As String) As ICompanyPrices
        ReadOnly Property Calendar As IFXCalendar
    End Interface
End Namespace
