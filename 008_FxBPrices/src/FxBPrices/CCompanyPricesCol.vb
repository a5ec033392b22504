' Holds an ordered set of company price objects and turns the whole set into one XML document or
' rebuilds it from one. ExportXml creates a document with a single root element, then has each
' item build its own node under the collection's shared format, export options and ID-only flag,
' restoring each item's own settings afterwards. ImportXml disposes the current items and creates
' a new price object for each child of a matching root element, passing on the remote reference
' and option flag given to the constructor. Item and Remove take 1-based indexes.
Imports FxBPricesInterfaces
Imports System.Xml

Namespace FxBPrices
Public Class CCompanyPricesCol
    Implements ICompanyPricesCollection, IDisposable

    Private m_ExportOptions As ExportOptionValues
    Private m_XMLFormat As FxBXMLFormat

    Private m_Remote As IFxBPricesRemote2
    Private m_OnlyExportIDs As Boolean
    Private m_CompanyPricesOption As Boolean
    Private m_Items As List(Of ICompanyPrices)

    ''' <summary>
    ''' The list must exist before ClearItems runs; on the empty list ClearItems only resets the
    ''' export options and the ID-only flag.
    ''' </summary>
    Sub New(ByRef remote As IFxBPricesRemote2, ByVal optionFlag As Boolean)
        m_Items = New List(Of ICompanyPrices)
        disposedValue = False
        m_Remote = remote
        m_CompanyPricesOption = optionFlag
        ClearItems()
    End Sub

    ''' <summary>
    ''' Each item is cast to IDisposable, so every stored item must implement it. The XML format is
    ''' not reset here.
    ''' </summary>
    Private Sub ClearItems()
        For Each item As ICompanyPrices In m_Items
            CType(item, IDisposable).Dispose()
        Next
        m_Items.Clear()
        m_ExportOptions = 0
        m_OnlyExportIDs = False
    End Sub

    Private Sub Add(ByVal CompanyPrices As ICompanyPrices) Implements ICompanyPricesCollection.Add
        m_Items.Add(CompanyPrices)
    End Sub

    Private ReadOnly Property Count As Integer Implements ICompanyPricesCollection.Count
        Get
            Return m_Items.Count
        End Get
    End Property

    Private Property ExportOptions As ExportOptionValues Implements ICompanyPricesCollection.ExportOptions
        Get
            Return m_ExportOptions
        End Get
        Set(ByVal value As ExportOptionValues)
            m_ExportOptions = value
        End Set
    End Property

    ''' <summary>
    ''' Indexes run from 1 to Count; with 3 items, Item(3) returns the list's element 2 and Item(4)
    ''' returns Nothing, while an index of 0 or less reaches the list and throws.
    ''' </summary>
    Private ReadOnly Property Item(ByVal Index As Integer) As ICompanyPrices Implements ICompanyPricesCollection.Item
        Get
            If m_Items.Count < Index Then
                Return Nothing
            Else
                Return m_Items(Index - 1)
            End If
        End Get
    End Property

    Private Property OnlyExportIDs As Boolean Implements ICompanyPricesCollection.OnlyExportIDs
        Get
            Return m_OnlyExportIDs
        End Get
        Set(ByVal value As Boolean)
            m_OnlyExportIDs = value
        End Set
    End Property

    Private Property XMLFormat As FxBXMLFormat Implements ICompanyPricesCollection.XMLFormat
        Get
            Return m_XMLFormat
        End Get
        Set(ByVal value As FxBXMLFormat)
            m_XMLFormat = value
        End Set
    End Property

    ''' <summary>
    ''' An empty collection gives String.Empty rather than a document with an empty root.
    ''' </summary>
    Private Function ExportXml() As String Implements ICompanyPricesCollection.ExportXml
        Dim item As ICompanyPrices
        Dim savedFormat As FxBXMLFormat
        Dim savedOptions As ExportOptionValues
        Dim savedOnlyGIDs As Boolean
        Dim doc As XmlDocument
        Dim node As XmlNode

        doc = Nothing
        If m_Items.Count > 0 Then
            CreateDocument(doc)
            For Each item In m_Items
                savedFormat = item.XMLFormat
                savedOptions = item.ExportOptions
                ' The item's own ID-only flag is saved only when it has a SettingsModels object,
                ' and is restored under the same check.
                If item.SettingsModels IsNot Nothing Then
                    savedOnlyGIDs = item.SettingsModels.OnlyExportSettingsGIDs
                    item.SettingsModels.OnlyExportSettingsGIDs = m_OnlyExportIDs
                End If
                item.XMLFormat = Me.XMLFormat
                item.ExportOptions = Me.ExportOptions
                ' The cast means every item must be a CCompanyPrices; a node whose OuterXml is
                ' empty is left out.
                node = CType(item, CCompanyPrices).BuildXmlNode(doc, Nothing)
                If node.OuterXml.Length > 0 Then
                    ' The first child of the document is the root element added by CreateDocument.
                    doc.ChildNodes(0).AppendChild(node)
                End If
                ' Restoring the item's saved settings keeps the collection-level export choices
                ' from remaining on the item.
                item.ExportOptions = savedOptions
                item.XMLFormat = savedFormat
                If item.SettingsModels IsNot Nothing Then
                    item.SettingsModels.OnlyExportSettingsGIDs = savedOnlyGIDs
                End If
            Next
            Return doc.OuterXml
        Else
            Return String.Empty
        End If
    End Function

    Private Sub ImportXml(ByVal Xml As String) Implements ICompanyPricesCollection.ImportXml
        Dim lastIndex, index As Integer
        Dim prices As CCompanyPrices
        Dim doc As New XmlDocument
        ' With no resolver, the document does not fetch external DTDs or entities while loading.
        doc.XmlResolver = Nothing

        ' An empty string leaves the current items untouched; any other input first disposes and
        ' drops them, even if the root name then does not match.
        If (Len(Xml) > 0) Then
            ClearItems()
            doc.LoadXml(Xml)
            If doc.DocumentElement IsNot Nothing Then
                If doc.DocumentElement.Name = RootNodeName Then
                    lastIndex = doc.DocumentElement.ChildNodes.Count - 1
                    For index = 0 To lastIndex
                        prices = New CCompanyPrices(m_Remote, m_CompanyPricesOption)
                        prices.MergeXmlNodes(doc.DocumentElement.ChildNodes(index), True)
                        m_Items.Add(prices)
                    Next
                End If
            End If
        End If
    End Sub

    Private Sub CreateDocument(ByRef doc As XmlDocument)
        Dim rootNode As XmlNode
        doc = New XmlDocument
        rootNode = CreateElement(doc, RootNodeName)
        doc.AppendChild(rootNode)
    End Sub

    ''' <summary>
    ''' Uses the same 1-based index as Item; the removed item is not disposed here.
    ''' </summary>
    Private Sub Remove(ByVal Index As Integer) Implements ICompanyPricesCollection.Remove
        m_Items.RemoveAt(Index - 1)
    End Sub

#Region " IDisposable Support "

    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                For Each item As ICompanyPrices In m_Items
                    CType(item, IDisposable).Dispose()
                Next
                m_Items.Clear()
            End If
            m_Remote = Nothing
        End If
        ' Setting the flag after the first call makes later Dispose calls do nothing.
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
