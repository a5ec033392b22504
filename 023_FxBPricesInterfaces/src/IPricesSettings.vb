Namespace FxBPricesInterfaces
    Public Interface IPricesSettings
        Property EntryDate As Date
        Property ExpirationDate As Date
        Property OnlyExportGIDs As Boolean
        ''' <summary>
        ''' SettingsData is a parameterized property. It is read as
        ''' s.SettingsData(SettingValueTypes.MinimumSpread) and assigned the same way, and aliases
        ''' on one SettingValueTypes line reach the same argument.
        ''' </summary>
        Property SettingsData(ByVal settingType As SettingValueTypes) As Double
        Property SettingsGID As String
        Property XMLFormat As FxBXMLFormat
        Function ExportXml() As String
        Function ExportXmlDiff(ByVal PricesSettings As IPricesSettings) As String
        Sub ImportXml(ByVal Xml As String)
        Sub ImportXmlMerge(ByVal Xml As String)
        Property Tenor As String
        ''' <summary>
        ''' These functions are keyed by FeedTypes, apart from SettingsData's MinimumStrike and
        ''' MaximumStrike entries.
        ''' </summary>
        Function MinimumStrike(ByVal feedType As FeedTypes) As Double
        Function MaximumStrike(ByVal feedType As FeedTypes) As Double
    End Interface
End Namespace
