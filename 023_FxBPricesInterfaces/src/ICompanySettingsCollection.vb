Namespace FxBPricesInterfaces
    Public Interface ICompanySettingsCollection
        Sub Add(ByVal CompanySettings As ICompanySettings)
        ReadOnly Property Count As Integer
        ''' <summary>
        ''' Item and Remove take a parameter named ModelNumber rather than an index. This differs
        ''' from ICompanyPricesCollection.
        ''' </summary>
        Default ReadOnly Property Item(ByVal ModelNumber As Integer) As ICompanySettings
        ReadOnly Property MaxEntryDate As Date
        Sub Remove(ByVal ModelNumber As Integer)
        Function ExportXML() As String
        Sub ImportXML(ByVal Xml As String)
        Property XMLFormat As FxBXMLFormat
        ReadOnly Property ModelNumbers As Integer()
        Function ExportXmlDiff(CompanySettingsCollection As ICompanySettingsCollection) As String
        Sub ImportXmlMerge(XML As String)
        Property OnlyExportSettingsGIDs As Boolean
        Property UseSettingsModel As Integer
        ''' <summary>
        ''' The interface declares GetEnumerator but does not inherit IEnumerable. APIs that need
        ''' IEnumerable cannot take it directly, and For Each over it yields Object items.
        ''' </summary>
        Function GetEnumerator() As IEnumerator
    End Interface
End Namespace
