' Exposes a company's prices, settings models, export options and XML format, and converts them to
' and from XML. Export creates one root element whose tag depends on the XML format. It then
' appends a price-data node, a settings node, or both, as the export options allow. Passing
' another company-prices object makes each section a diff against it. Import walks the children of
' the document element and routes each one by tag name to the prices object or the settings
' collection. The symbol, tenor and account properties read the first settings model and the
' `_remote` link.
Imports System.Xml
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces
Imports ElsymLogger
Imports ICSharpCode.SharpZipLib.Zip

Namespace FxBPrices
Partial Public Class CCompanyPrices
    Implements FxBPricesInterfaces.ICompanyPrices
    Implements System.IDisposable

#Region "Class Variables"

#End Region
#Region "Interface overriden properties"
    Public Property ExportOptions() As ExportOptionValues Implements ICompanyPrices.ExportOptions
        Get
            Return _exportOptionValues
        End Get
        Set(ByVal value As ExportOptionValues)
            _exportOptionValues = value
        End Set
    End Property
    ''' <summary>
    ''' Both accessors throw, so any caller still using UseSettingsModel fails at run time.
    ''' </summary>
    Public Property SelectedSettingsModel() As Integer Implements ICompanyPrices.UseSettingsModel
        Get
            Throw New Exception("Deprecated")
        End Get
        Set(ByVal value As Integer)
            Throw New Exception("Deprecated")
        End Set
    End Property
    Public Property Prices() As FxBPricesInterfaces.IPrices Implements ICompanyPrices.Prices
        Get
            Return _prices
        End Get
        Set(ByVal value As FxBPricesInterfaces.IPrices)
            _prices = value
        End Set
    End Property
    ''' <summary>
    ''' Returns entry 0 of the settings collection. If that entry is Nothing, the loop keeps the
    ''' first non-null entry. If the collection is empty, a new default settings model is created
    ''' and added, so the getter never returns Nothing for an empty collection.
    ''' </summary>
    Public Property ConfiguredTenor() As FxBPricesInterfaces.ICompanySettings Implements ICompanyPrices.Settings
        Get
            Dim tmpSettings As FxBPricesInterfaces.ICompanySettings = _settingsModels(0)
            If tmpSettings Is Nothing Then
                If _settingsModels.Count > 0 Then
                    For Each tmpSetting As FxBPricesInterfaces.ICompanySettings In Me._settingsModels
                        If tmpSettings Is Nothing Then
                            tmpSettings = tmpSetting
                        End If
                    Next
                Else
                    tmpSettings = New CCompanySettings(Me, Nothing)
                    Me._settingsModels.Add(tmpSettings)
                    ' Requires SettingsModels to hold a CCompanySettingsCollection. BuildXmlNode
                    ' and MergeXmlNodes make the same cast.
                    CType(Me._settingsModels, CCompanySettingsCollection).TrimEntries()
                    Return tmpSettings
                End If
            End If
            Return tmpSettings
        End Get
        Set(ByVal value As FxBPricesInterfaces.ICompanySettings)
            ' The setter appends instead of replacing entry 0. The getter therefore returns the
            ' new value only when no earlier non-null entry exists.
            Me._settingsModels.Add(value)
        End Set
    End Property
    Public Property SettingsModels() As FxBPricesInterfaces.ICompanySettingsCollection Implements ICompanyPrices.SettingsModels
        Get
            Return _settingsModels
        End Get
        Set(ByVal value As FxBPricesInterfaces.ICompanySettingsCollection)
            _settingsModels = value
        End Set
    End Property
    Public ReadOnly Property Symbol() As FxBPricesInterfaces.ISymbol Implements ICompanyPrices.Symbol
        Get
            ' The symbol key comes from the first settings model and falls back to the prices
            ' object's symbol when empty. For example, an empty settings symbol and a prices
            ' symbol "X" look up "X" in the remote symbol table.
            Dim tmpSymbolString As String = ""
            If _settingsModels IsNot Nothing Then
                If _settingsModels(0) IsNot Nothing Then
                    tmpSymbolString = _settingsModels(0).Symbol
                End If
            End If
            If tmpSymbolString.Length = 0 And _prices IsNot Nothing Then
                tmpSymbolString = _prices.Symbol
            End If
            If Not String.IsNullOrEmpty(tmpSymbolString) Then
                ' The null-conditional makes the result Nothing when `_remote` is Nothing.
                Return Me._remote?.GetAllSymbols().Item(tmpSymbolString)
            End If
            Return Nothing
        End Get
    End Property
    Public Property XMLFormat() As FxBPricesInterfaces.FxBXMLFormat Implements FxBPricesInterfaces.ICompanyPrices.XMLFormat
        Get
            Return Me._xmlFormat
        End Get
        Set(ByVal value As FxBPricesInterfaces.FxBXMLFormat)
            Me._xmlFormat = value
        End Set
    End Property
    Public Function ExportXml() As String Implements ICompanyPrices.ExportXml
        Dim tmpXmlDoc As New XmlDocument
        ' Only the root element's OuterXml is returned; the element is never appended to the
        ' document.
        Return BuildXmlNode(tmpXmlDoc).OuterXml
    End Function
    Public Function ExportXmlDiff(ByVal CompanyPrices As ICompanyPrices) As String Implements ICompanyPrices.ExportXmlDiff
        Dim tmpXmlDoc As New XmlDocument
        ' CompanyPrices is the baseline. Sections with no differences are left out of the result.
        Return BuildXmlNode(tmpXmlDoc, CompanyPrices).OuterXml
    End Function
    Public Sub ImportXml(ByVal Xml As String) Implements ICompanyPrices.ImportXml
        ImportXmlCore(Xml, True)
    End Sub
    Public Sub ImportXmlMerge(ByVal Xml As String) Implements ICompanyPrices.ImportXmlMerge
        ImportXmlCore(Xml, False)
    End Sub
    Private Sub ImportXmlCore(ByVal Xml As String, ByVal IsUpdate As Boolean)
        Dim tmpXmlDoc As New XmlDocument
        ' Clearing the resolver stops the parser from fetching external DTDs or entities while
        ' loading the input.
        tmpXmlDoc.XmlResolver = Nothing
        Dim tmpXmlNode As XmlNode = Nothing
        ' Len returns 0 for Nothing, so a null or empty string skips loading and merging entirely.
        ' Malformed XML makes LoadXml throw.
        If Len(Xml) > 0 Then
            tmpXmlDoc.LoadXml(Xml)
        End If
        If tmpXmlDoc.ChildNodes.Count > 0 Then
            ' Only the document element is treated as the company-prices root.
            tmpXmlNode = tmpXmlDoc.DocumentElement
        End If
        If Len(Xml) > 0 Then
            MergeXmlNodes(tmpXmlNode, IsUpdate)
        End If
    End Sub

    Friend Function BuildXmlNode(ByRef XmlDoc As XmlDocument, Optional ByRef CompanyPrices As FxBPricesInterfaces.ICompanyPrices = Nothing) As XmlNode
        Dim tmpXMLNode As XmlNode = Nothing
        Dim tmpXMLMainNode As XmlNode

        ' Any non-zero format selects the compact root tag. The same format is pushed into the
        ' prices and settings before they serialize.
        If Me._xmlFormat <> 0 Then
            tmpXMLMainNode = modSharedFunctions.CreateElement(XmlDoc, modSharedFunctions.XmlTagCompanyPricesCompact)
        Else
            tmpXMLMainNode = modSharedFunctions.CreateElement(XmlDoc, modSharedFunctions.XmlTagCompanyPrices)
        End If

        ' All and PricesOnly both include prices. SettingsOnly skips this block.
        If Me._exportOptionValues = FxBPricesInterfaces.ExportOptionValues.All Or Me._exportOptionValues = FxBPricesInterfaces.ExportOptionValues.PricesOnly Then
            Me._prices.XMLFormat = Me._xmlFormat
            ' Both this object's prices and the baseline's prices must be CPrices, or the casts
            ' throw.
            Dim tmpPrices As CPrices = CType(Me._prices, CPrices)
            If Not CompanyPrices Is Nothing Then
                tmpXMLNode = tmpPrices.PriceData.ExportXml(CType(CompanyPrices.Prices, CPrices).PriceData)
                ' A diff node with no children and no attributes means the prices match. Dropping
                ' it keeps an empty element out of the output: identical prices leave the root
                ' with only the settings diff.
                If tmpXMLNode.ChildNodes.Count = 0 And tmpXMLNode.Attributes.Count = 0 Then
                    tmpXMLNode = Nothing
                End If
            Else
                tmpXMLNode = tmpPrices.PriceData.ToXmlNode(XmlDoc)
            End If
            If Not tmpXMLNode Is Nothing Then
                ' The child node is deep-copied with ImportNode so that a node built in another
                ' document can be appended under this root.
                tmpXMLMainNode.AppendChild(XmlDoc.ImportNode(tmpXMLNode, True))
            End If
        End If

        If Me._exportOptionValues = FxBPricesInterfaces.ExportOptionValues.All Or Me._exportOptionValues = FxBPricesInterfaces.ExportOptionValues.SettingsOnly Then
            Me._settingsModels.XMLFormat = Me._xmlFormat
            Dim tmpSettingsModelsCollection As CCompanySettingsCollection = CType(_settingsModels, CCompanySettingsCollection)

            If Not CompanyPrices Is Nothing Then
                tmpXMLNode = tmpSettingsModelsCollection.BuildDiffXml(CompanyPrices.SettingsModels)
                ' The same empty-diff rule applies to settings.
                If tmpXMLNode.ChildNodes.Count = 0 And tmpXMLNode.Attributes.Count = 0 Then
                    tmpXMLNode = Nothing
                End If
            Else
                tmpXMLNode = tmpSettingsModelsCollection.BuildXmlNode(XmlDoc, False)
            End If
            If Not tmpXMLNode Is Nothing Then
                tmpXMLMainNode.AppendChild(XmlDoc.ImportNode(tmpXMLNode, True))
            End If

        End If

        Return tmpXMLMainNode
    End Function

    ''' <summary>
    ''' A Nothing node is ignored. Children whose tag matches no case are skipped. Children are
    ''' processed in document order.
    ''' </summary>
    Friend Sub MergeXmlNodes(ByRef Node As XmlNode, ByVal IsUpdate As Boolean)
        If Not Node Is Nothing Then
            Dim tmpXMLNode As XmlNode
            For Each tmpXMLNode In Node.ChildNodes
                Select Case tmpXMLNode.Name
                    Case modSharedFunctions.XmlTagPrices
                        If IsUpdate Then
                            ' A full import replaces the prices object before merging. A later
                            ' price-data element in the same document then writes into the new
                            ' object.
                            Me._prices = New CPrices(Me)
                        End If
                        ' On a merge import the existing `_prices` is reused, so it must already
                        ' be set.
                        Me._prices.ImportXmlMerge(tmpXMLNode.OuterXml)

                    Case modSharedFunctions.XmlTagPriceData
                        CType(Me._prices, CPrices).PriceData.ReadXmlNode(tmpXMLNode, IsUpdate)

                    ' Four different tag names all route to the settings collection importer.
                    Case modSharedFunctions.XmlTagSettingsModels, modSharedFunctions.XmlTagSettingsModel, modSharedFunctions.XmlTagCompanySettings, modSharedFunctions.XmlTagSettings
                        CType(Me._settingsModels, CCompanySettingsCollection).ImportSettingsNode(tmpXMLNode, IsUpdate)

                End Select
            Next
        End If
    End Sub
#End Region

    Public Property GUID() As Guid Implements ICompanyPrices.GUID
        Get
            Return _guid
        End Get
        Set(ByVal Value As Guid)
            _guid = Value
        End Set
    End Property
    Public ReadOnly Property ConfiguredTenors() As FxBPricesInterfaces.ICompanySettings Implements ICompanyPrices.ConfiguredTenors
        Get
            Dim tmpTenors As Collections.ArrayList = Nothing
            ' Configured spot currency tenors come from the bridge trader link. Without `_remote`
            ' or its link, the list stays Nothing and BuildSettings returns a plain copy of the
            ' first settings model.
            If Not Me._remote Is Nothing Then
                If Not Me._remote.BridgeTraderLink Is Nothing Then
                    tmpTenors = Me._remote.BridgeTraderLink.GetConfiguredTenors(Data.BridgeTrader.CSymbol.AssetTypeEnum.Currency, Data.BridgeTrader.CSymbol.TenorTypeEnum.Spot)
                End If
            End If
            Return BuildSettings(tmpTenors, Date.Now)
        End Get
    End Property
    ''' <summary>
    ''' The first settings model is copied through an XML round trip. When Tenors is non-empty, the
    ''' copy's settings are cleared and rebuilt with one entry per tenor, resolved from the first
    ''' model for ValueDate. Tenors that resolve to Nothing are skipped. For example, tenors 1W and
    ''' 1M where only 1W resolves give a single entry with Tenor 1W.
    ''' </summary>
    Friend Function BuildSettings(ByVal Tenors As Collections.ArrayList, ByVal ValueDate As Date) As FxBPricesInterfaces.ICompanySettings
        Dim tmpConfiguredTenors As FxBPricesInterfaces.ICompanySettings = New CCompanySettings(Me, Nothing)

        'Copy the original settings model (all settings).
        tmpConfiguredTenors.ImportXml(Me._settingsModels(0).ExportXml())
        If Not Tenors Is Nothing Then
            If Tenors.Count > 0 Then
                'Remove all the settings, then add our tenors.
                tmpConfiguredTenors.ClearSettings()
                ' Every element of Tenors must be a String, or the loop throws
                ' InvalidCastException.
                For Each tmpTenor As String In Tenors
                    Dim tmpPricesSettings As FxBPricesInterfaces.IPricesSettings
                    tmpPricesSettings = Me._settingsModels(0).PricesSettings(tmpTenor, ValueDate)
                    If Not tmpPricesSettings Is Nothing Then
                        ' The returned settings get their Tenor set to the requested name,
                        ' whatever name the lookup matched.
                        CType(tmpPricesSettings, CPricesSettings).Tenor = tmpTenor
                        tmpConfiguredTenors.Add(tmpPricesSettings)
                    End If
                Next
            End If
        End If

        Return tmpConfiguredTenors
    End Function
    Public Property AccountNumber() As String Implements ICompanyPrices.AccountNumber
        Get
            ' When no number has been assigned and the link exists, the link's UserID is returned
            ' without being stored. A later link change is therefore reflected.
            If _accountNumber Is Nothing And Not Me._remote Is Nothing Then
                If Not Me._remote.BridgeTraderLink Is Nothing Then
                    Return Me._remote.BridgeTraderLink.UserID
                End If
            End If
            Return _accountNumber
        End Get
        Friend Set(ByVal Value As String)
            _accountNumber = Value

            ' Every assignment resets `_accountCache`, even when the value is unchanged.
            _accountCache.Reset()

        End Set
    End Property

End Class
End Namespace
