Namespace FxBPricesInterfaces
    ''' <summary>
    ''' Inherits IEnumerable, so For Each works over it with Object items. Also inherits
    ''' IDisposable, so holders should call Dispose or use a Using block.
    ''' </summary>
    Public Interface ICompanySettings
        Inherits IEnumerable
        Inherits IDisposable
        ''' <summary>
        ''' These three overloads look up one IPricesSettings by expiry date, by month as a Short,
        ''' or by tenor string plus a UTC day. The default Item repeats the same three keys, so
        ''' settings(d) and settings.PricesSettings(d) take the same argument.
        ''' </summary>
        ReadOnly Property PricesSettings(ByVal ExpiryDate As Date) As IPricesSettings
        ReadOnly Property PricesSettings(ByVal Month As Short) As IPricesSettings
        ReadOnly Property PricesSettings(ByVal Tenor As String, ByVal todayUTC As Date) As IPricesSettings
        Sub ClearSettings()
        Property CompanyID As Short
        Property OnlyExportSettingsGIDs As Boolean
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(ByVal ExpiryDate As Date) As IPricesSettings
        Default ReadOnly Property Item(ByVal Month As Short) As IPricesSettings
        Default ReadOnly Property Item(ByVal Tenor As String, ByVal todayUTC As Date) As IPricesSettings
        Sub Add(ByVal pSettings As IPricesSettings)
        Property SamGID As String
        Property Symbol As String
        Property XMLFormat As FxBXMLFormat
        Function ExportXml() As String
        Function ExportXmlDiff(ByVal CompanySettings As ICompanySettings) As String
        ''' <summary>
        ''' GetSAMData and setSAMData read and write a Double keyed by SAMDataValues.
        ''' </summary>
        Function GetSAMData(ByVal samType As SAMDataValues) As Double
        Sub ImportXml(ByVal Xml As String)
        Sub ImportXmlMerge(ByVal Xml As String)
        Sub setSAMData(ByVal samType As SAMDataValues, ByVal newValue As Double)
    End Interface
End Namespace
