' Holds one instrument's settings and converts them to and from XML in one of two layouts: child
' elements when _XMLFormat is 0, or attributes on a single root element otherwise. ExportXML and
' ImportXML wrap the Friend BuildXmlNode and ParseXmlNode so a parent document can embed the same
' node. ParseXmlNode calls InitializeDefaults first, and BuildXmlNode leaves out fields that still
' hold those defaults, so an omitted field reads back as its default. The pip size and currency
' split are derived from the stored decimal places, multiplier and long name.
Imports FxBPricesInterfaces
Imports System.Xml
Imports FxBPrices.modSharedFunctions
Namespace FxBPrices
Public Class CSymbol
    Implements FxBPricesInterfaces.ISymbol
    ''' <summary>
    ''' Writes the backing fields of the auto-properties directly; Nothing gives False for the
    ''' Boolean and 0 for the numeric fields. _ID and _XMLFormat are not touched, so a reparse keeps
    ''' their earlier values unless the XML supplies an ID.
    ''' </summary>
    Private Sub InitializeDefaults()
        _Symbol = ""
        _SymbolLongName = ""
        _FSSymbol = ""
        _FSUseReciprocal = Nothing
        _FSMultiplier = Nothing
        _DXWeight = Nothing
        _ProcessClass = ""
        _SortKey = Nothing
        _DRateFlag = ""
        _FRateFlag = ""
        _TFSymbol = ""
        _DecimalPlaces = 4
        _ArielSymbol = ""
        _AssetType = 0
        _SymbolDescription = ""
        _BaseCurrency = ""
        _ProcessSourceIDs = New ArrayList
    End Sub
    Public Sub New()
        InitializeDefaults()
    End Sub

    ''' <summary>
    ''' These properties are Private, so callers reach them only through an ISymbol reference; the
    ''' class itself uses the compiler-made underscore fields.
    ''' </summary>
    Private Property Symbol As String Implements FxBPricesInterfaces.ISymbol.Symbol
    Private Property SymbolLongName As String Implements FxBPricesInterfaces.ISymbol.SymbolLongName
    Private Property FSSymbol As String Implements FxBPricesInterfaces.ISymbol.FSSymbol
    Private Property FSUseReciprocal As Boolean Implements FxBPricesInterfaces.ISymbol.FSUseReciprocal
    Private Property FSMultiplier As Double Implements FxBPricesInterfaces.ISymbol.FSMultiplier
    Private Property DXWeight As Short Implements FxBPricesInterfaces.ISymbol.DXWeight
    Private Property ProcessClass As String Implements FxBPricesInterfaces.ISymbol.ProcessClass
    Private Property SortKey As Short Implements FxBPricesInterfaces.ISymbol.SortKey
    Private Property DRateFlag As String Implements FxBPricesInterfaces.ISymbol.DRateFlag
    Private Property FRateFlag As String Implements FxBPricesInterfaces.ISymbol.FRateFlag
    Private Property TFSymbol As String Implements FxBPricesInterfaces.ISymbol.TFSymbol
    Private Property ID As Integer Implements FxBPricesInterfaces.ISymbol.ID
    Private Property XMLFormat As FxBPricesInterfaces.FxBXMLFormat Implements FxBPricesInterfaces.ISymbol.XMLFormat
    Private Property DecimalPlaces As Integer Implements FxBPricesInterfaces.ISymbol.DecimalPlaces
    Private Property ArielSymbol As String Implements FxBPricesInterfaces.ISymbol.ArielSymbol
    Private Property AssetType As FxBPricesInterfaces.AssetTypes Implements FxBPricesInterfaces.ISymbol.AssetType
    Private Property SymbolDescription As String Implements FxBPricesInterfaces.ISymbol.SymbolDescription
    Private Property BaseCurrency As String Implements FxBPricesInterfaces.ISymbol.BaseCurrency
    Private Property ProcessSourceIDs As ArrayList Implements FxBPricesInterfaces.ISymbol.ProcessSourceIDs

    ''' <summary>
    ''' Both codes of a pair must appear here for IsG10 to report True.
    ''' </summary>
    Private ReadOnly G10Currencies() As String = {"AUD", "NZD", "EUR", "GBP", "USD", "CAD", "CHF", "NOK", "SEK", "JPY"}

    ''' <summary>
    ''' Rounds an odd decimal place count down to even before scaling: 5 places gives 10^-(5-1) =
    ''' 0.0001, 4 places gives 0.0001, 3 places gives 0.01. With the multiplier applied, a
    ''' multiplier of 0 (the default) yields 0.
    ''' </summary>
    Public Function GetPipSize( _
        ByVal blnIgnoreMultiplier As Boolean _
    ) As Double
        Dim dblPipSize As Double = 0
        dblPipSize = 1 / (10 ^ (_DecimalPlaces - (_DecimalPlaces Mod 2)))
        If Not blnIgnoreMultiplier Then
            dblPipSize *= _FSMultiplier
        End If
        Return dblPipSize
    End Function
    ''' <summary>
    ''' The XmlDocument serves only as the node factory; the node is not appended to it, and its
    ''' OuterXml is returned.
    ''' </summary>
    Private Function ExportXML() As String Implements FxBPricesInterfaces.ISymbol.ExportXML
        Dim ret As String
        Dim r As New XmlDocument
        ret = BuildXmlNode(r).OuterXml
        Return ret
    End Function
    Private Sub ImportXML(ByVal Xml As String) Implements FxBPricesInterfaces.ISymbol.ImportXML
        Dim Doc As New XmlDocument
        Dim Node As XmlNode = Nothing
        ' An empty string returns without calling ParseXmlNode, so the current values are left
        ' unchanged rather than reset.
        If Len(Xml) > 0 Then
            ' Clearing the resolver stops LoadXml from fetching external DTDs or entities.
            Doc.XmlResolver = Nothing
            Doc.LoadXml(Xml)
            If Doc.DocumentElement IsNot Nothing Then
                Node = Doc.DocumentElement
            End If
            ' Called even when Node stays Nothing, in which case ParseXmlNode only restores the
            ' defaults.
            ParseXmlNode(Node)
        End If
    End Sub
    ''' <summary>
    ''' The layout is chosen by _XMLFormat; each branch writes the same fields under its own element
    ''' or attribute names, skipping any that equal its default so the output stays minimal.
    ''' </summary>
    Friend Function BuildXmlNode(ByRef r As XmlDocument) As XmlNode
        Dim n As XmlNode
        If _XMLFormat = 0 Then
            n = CreateElement(r, SymElemRoot)
            If _ID <> 0 Then AppendNumberElement(r, n, SymElemID, _ID)
            If Len(_Symbol) > 0 Then AppendTextElement(r, n, SymElemSymbol, _Symbol)
            If Len(_SymbolLongName) > 0 Then AppendTextElement(r, n, SymElemSymbolLongName, _SymbolLongName)
            If Len(_DRateFlag) > 0 Then AppendTextElement(r, n, SymElemDRateFlag, _DRateFlag)
            If Len(_FRateFlag) > 0 Then AppendTextElement(r, n, SymElemFRateFlag, _FRateFlag)
            If _DXWeight <> 0 Then AppendNumberElement(r, n, SymElemDXWeight, _DXWeight)
            If _FSMultiplier <> 0 Then AppendNumberElement(r, n, SymElemFSMultiplier, _FSMultiplier)
            If Len(_FSSymbol) > 0 Then AppendTextElement(r, n, SymElemFSSymbol, _FSSymbol)
            If _FSUseReciprocal Then AppendNumberElement(r, n, SymElemFSUseReciprocal, CDbl(""))
            If Len(_ProcessClass) > 0 Then AppendTextElement(r, n, SymElemProcessClass, _ProcessClass)
            If _SortKey <> 0 Then AppendNumberElement(r, n, SymElemSortKey, _SortKey)
            If Len(_TFSymbol) > 0 Then AppendTextElement(r, n, SymElemTFSymbol, _TFSymbol)
            ' Compared with 4 because InitializeDefaults sets 4, so only a non-default precision
            ' is written.
            If _DecimalPlaces <> 4 Then AppendTextElement(r, n, SymElemDecimalPlaces, CStr(_DecimalPlaces))
            If Len(_ArielSymbol) > 0 Then AppendTextElement(r, n, SymElemArielSymbol, _ArielSymbol)
            ' The default asset type 0 passes this test, so the asset type is written whenever it
            ' is zero or above.
            If _AssetType >= 0 Then AppendNumberElement(r, n, SymElemAssetType, CInt(_AssetType))
            If Len(_SymbolDescription) > 0 Then AppendTextElement(r, n, SymElemSymbolDescription, _SymbolDescription)
            If Len(_BaseCurrency) > 0 Then AppendTextElement(r, n, SymElemBaseCurrency, _BaseCurrency)
            ' The list is stored as one comma-joined string; ParseXmlNode splits it back on
            ' commas.
            If _ProcessSourceIDs.Count > 0 Then AppendTextElement(r, n, SymElemProcessSourceIDs, Join(_ProcessSourceIDs.ToArray, ","))
        Else
            n = CreateElement(r, SymAttrRoot)
            If _ID <> 0 Then SetAttribute(n, SymAttrID, _ID)
            If Len(_Symbol) > 0 Then SetAttribute(n, SymAttrSymbol, _Symbol)
            If Len(_SymbolLongName) > 0 Then SetAttribute(n, SymAttrSymbolLongName, _SymbolLongName)
            If Len(_DRateFlag) > 0 Then SetAttribute(n, SymAttrDRateFlag, _DRateFlag)
            If Len(_FRateFlag) > 0 Then SetAttribute(n, SymAttrFRateFlag, _FRateFlag)
            If _DXWeight <> 0 Then SetAttribute(n, SymAttrDXWeight, _DXWeight)
            If _FSMultiplier <> 0 Then SetAttribute(n, SymAttrFSMultiplier, _FSMultiplier)
            If Len(_FSSymbol) > 0 Then SetAttribute(n, SymAttrFSSymbol, _FSSymbol)
            If _FSUseReciprocal Then SetAttribute(n, SymAttrFSUseReciprocal, "")
            If Len(_ProcessClass) > 0 Then SetAttribute(n, SymAttrProcessClass, _ProcessClass)
            If _SortKey <> 0 Then SetAttribute(n, SymAttrSortKey, _SortKey)
            If Len(_TFSymbol) > 0 Then SetAttribute(n, SymAttrTFSymbol, _TFSymbol)
            If _DecimalPlaces <> 4 Then SetAttribute(n, SymAttrDecimalPlaces, _DecimalPlaces)
            If Len(_ArielSymbol) > 0 Then SetAttribute(n, SymAttrArielSymbol, _ArielSymbol)
            If _AssetType >= 0 Then SetAttribute(n, SymAttrAssetType, _AssetType)
            If Len(_SymbolDescription) > 0 Then SetAttribute(n, SymAttrSymbolDescription, _SymbolDescription)
            If Len(_BaseCurrency) > 0 Then SetAttribute(n, SymAttrBaseCurrency, _BaseCurrency)
            If _ProcessSourceIDs.Count > 0 Then SetAttribute(n, SymAttrProcessSourceIDs, Join(_ProcessSourceIDs.ToArray, ","))
        End If
        Return n
    End Function
    ''' <summary>
    ''' Resets to defaults, then picks the layout from the root name: a root named SymAttrRoot is
    ''' read by its attributes, anything else by its child elements. Names it does not recognise are
    ''' ignored, and a repeated name leaves the last value.
    ''' </summary>
    Friend Sub ParseXmlNode(ByRef n As XmlNode)
        Dim c As XmlNode
        Dim a As XmlAttribute
        Dim b As String
        Dim s() As String
        InitializeDefaults()
        If Not n Is Nothing Then
            If n.Name = SymAttrRoot Then
                For Each a In n.Attributes
                    b = a.Name
                    If b = SymAttrID Then
                        _ID = ParseInt32Safe(a.Value)
                    ElseIf b = SymAttrSymbol Then
                        _Symbol = a.Value
                    ElseIf b = SymAttrSymbolLongName Then
                        _SymbolLongName = a.Value
                    ElseIf b = SymAttrDRateFlag Then
                        _DRateFlag = a.Value
                    ElseIf b = SymAttrDXWeight Then
                        _DXWeight = ParseInt16Safe(a.Value)
                    ElseIf b = SymAttrFRateFlag Then
                        _FRateFlag = a.Value
                    ElseIf b = SymAttrFSMultiplier Then
                        _FSMultiplier = ParseDoubleOrDefault(a.Value, 0)
                    ElseIf b = SymAttrFSSymbol Then
                        _FSSymbol = a.Value
                    ElseIf b = SymAttrFSUseReciprocal Then
                        _FSUseReciprocal = CBool(a.Value)
                    ElseIf b = SymAttrProcessClass Then
                        _ProcessClass = a.Value
                    ElseIf b = SymAttrSortKey Then
                        _SortKey = ParseInt16Safe(a.Value)
                    ElseIf b = SymAttrTFSymbol Then
                        _TFSymbol = a.Value
                    ElseIf b = SymAttrDecimalPlaces Then
                        _DecimalPlaces = ParseInt32Safe(a.Value)
                    ElseIf b = SymAttrArielSymbol Then
                        _ArielSymbol = a.Value
                    ElseIf b = SymAttrAssetType Then
                        _AssetType = CInt(a.Value)
                    ElseIf b = SymAttrSymbolDescription Then
                        _SymbolDescription = a.Value
                    ElseIf b = SymAttrBaseCurrency Then
                        _BaseCurrency = a.Value
                    ElseIf b = SymAttrProcessSourceIDs Then
                        s = a.Value.Split(","c)
                        ' Adapter wraps the split array instead of copying it, so the list holds
                        ' the raw strings, including an empty string for a blank value.
                        _ProcessSourceIDs = ArrayList.Adapter(s)
                    End If
                Next
            Else
                ' Only direct children are read; InnerText flattens any markup nested inside a
                ' child.
                For Each c In n.ChildNodes
                    b = c.Name
                    If b = SymElemID Then
                        _ID = ParseInt32Safe(c.InnerText)
                    ElseIf b = SymElemSymbol Then
                        _Symbol = c.InnerText
                    ElseIf b = SymElemSymbolLongName Then
                        _SymbolLongName = c.InnerText
                    ElseIf b = SymElemDRateFlag Then
                        _DRateFlag = c.InnerText
                    ElseIf b = SymElemDXWeight Then
                        _DXWeight = ParseInt16Safe(c.InnerText)
                    ElseIf b = SymElemFRateFlag Then
                        _FRateFlag = c.InnerText
                    ElseIf b = SymElemFSMultiplier Then
                        _FSMultiplier = ParseDoubleOrDefault(c.InnerText, 0)
                    ElseIf b = SymElemFSSymbol Then
                        _FSSymbol = c.InnerText
                    ElseIf b = SymElemFSUseReciprocal Then
                        _FSUseReciprocal = CBool(c.InnerText)
                    ElseIf b = SymElemProcessClass Then
                        _ProcessClass = c.InnerText
                    ElseIf b = SymElemSortKey Then
                        _SortKey = ParseInt16Safe(c.InnerText)
                    ElseIf b = SymElemTFSymbol Then
                        _TFSymbol = c.InnerText
                    ElseIf b = SymElemDecimalPlaces Then
                        _DecimalPlaces = ParseInt32Safe(c.InnerText)
                    ElseIf b = SymElemArielSymbol Then
                        _ArielSymbol = c.InnerText
                    ElseIf b = SymElemAssetType Then
                        _AssetType = CInt(c.InnerText)
                    ElseIf b = SymElemSymbolDescription Then
                        _SymbolDescription = c.InnerText
                    ElseIf b = SymElemBaseCurrency Then
                        _BaseCurrency = c.InnerText
                    ElseIf b = SymElemProcessSourceIDs Then
                        s = c.InnerText.Split(","c)
                        _ProcessSourceIDs = ArrayList.Adapter(s)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the text before the first slash, so "EUR/USD" gives "EUR"; a name without a slash is
    ''' returned whole, and an empty name gives an empty string.
    ''' </summary>
    Public ReadOnly Property CCY1() As String Implements FxBPricesInterfaces.ISymbol.CCY1
        Get
            Dim ret As String = ""
            If _SymbolLongName.Contains("/") Then
                ret = _SymbolLongName.Substring(0, _SymbolLongName.IndexOf("/"))
            Else
                ret = _SymbolLongName
            End If
            Return ret
        End Get
    End Property
    ''' <summary>
    ''' Takes the text after the first slash, so "EUR/USD" gives "USD"; without a slash the second
    ''' currency comes from _BaseCurrency instead of the long name.
    ''' </summary>
    Public ReadOnly Property CCY2() As String Implements FxBPricesInterfaces.ISymbol.CCY2
        Get
            Dim ret As String = ""
            If _SymbolLongName.Contains("/") Then
                ret = _SymbolLongName.Substring(_SymbolLongName.IndexOf("/") + 1)
            Else
                ret = _BaseCurrency
            End If
            Return ret
        End Get
    End Property

    Private ReadOnly Property IsG10() As Boolean Implements FxBPricesInterfaces.ISymbol.IsG10
        Get
            ' When CCY1 is in the list but CCY2 is not, the Get ends without a Return and yields
            ' the Boolean default False, so True comes only when both codes match.
            If G10Currencies.Contains(CCY1) Then
                If G10Currencies.Contains(CCY2) Then
                    Return True
                End If
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gives the same value as GetPipSize(False): the decimal places rounded down to even set the
    ''' power of ten, and the result is always scaled by FSMultiplier.
    ''' </summary>
    Public ReadOnly Property PipSize() As Double Implements FxBPricesInterfaces.ISymbol.PipSize
        Get
            Return 1 / (10 ^ (DecimalPlaces - (DecimalPlaces Mod 2))) * FSMultiplier
        End Get
    End Property

End Class
End Namespace
