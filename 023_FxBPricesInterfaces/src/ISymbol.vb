Namespace FxBPricesInterfaces
    Public Interface ISymbol
        ''' <summary>
        ''' CCY1, CCY2 and PipSize are read-only, while the other descriptive members can be
        ''' assigned.
        ''' </summary>
        ReadOnly Property CCY1 As String
        ReadOnly Property CCY2 As String
        ReadOnly Property PipSize As Double
        Property Symbol As String
        Property SymbolLongName As String
        Property FSSymbol As String
        Property FSUseReciprocal As Boolean
        Property FSMultiplier As Double
        Property DXWeight As Short
        Property ProcessClass As String
        Property SortKey As Short
        Property DRateFlag As String
        Property FRateFlag As String
        Property TFSymbol As String
        Property ID As Integer
        Property XMLFormat As FxBXMLFormat
        Property DecimalPlaces As Integer
        Property ArielSymbol As String
        Property AssetType As AssetTypes
        Property SymbolDescription As String
        Property BaseCurrency As String
        ''' <summary>
        ''' ProcessSourceIDs is an untyped ArrayList, so its elements come back as Object and need a
        ''' cast.
        ''' </summary>
        Property ProcessSourceIDs As ArrayList
        Function ExportXML() As String
        Sub ImportXML(ByVal Xml As String)
        ''' <summary>
        ''' IsG10 is read-only, like the currency members.
        ''' </summary>
        ReadOnly Property IsG10 As Boolean
    End Interface
End Namespace
