Imports FxBPricesInterfaces
Imports System.Xml

Namespace FxBPrices
Partial Public Class CCompanySettingsCollection
    Implements FxBPricesInterfaces.ICompanySettingsCollection  'Collection of CPricesSettings
    Private m_CompanySettingsCollection As New SortedList(Of UInt16, ICompanySettings) 'List of settings
    Private Shadows m_XMLFormat As FxBXMLFormat
    Private m_OnlyExportSettingsGIDs As Boolean
    Private m_ICompanyPrices As ICompanyPrices
    Private m_Clone As CCompanySettingsCollection
    '-------------------------------------------------------------------------------------
    'Returns the underlying list of settings
    '-------------------------------------------------------------------------------------
    Friend ReadOnly Property CSList() As SortedList(Of UInt16, ICompanySettings)
        Get
            CSList = m_CompanySettingsCollection
        End Get
    End Property

    '-------------------------------------------------------------------------------------
    'Initialises the object
    '-------------------------------------------------------------------------------------
    Public Sub New(ByRef r As FxBPricesInterfaces.ICompanyPrices)
        m_ICompanyPrices = r
    End Sub
    Private Sub New(ByRef r As CCompanySettingsCollection)
        Me.New(r.m_ICompanyPrices)
        m_CompanySettingsCollection = New SortedList(Of UInt16, ICompanySettings)(r.m_CompanySettingsCollection.Count)
        For Each kvp As KeyValuePair(Of UInt16, ICompanySettings) In r.m_CompanySettingsCollection
            m_CompanySettingsCollection.Add(kvp.Key, DirectCast(kvp.Value, CCompanySettings).Clone)
        Next
    End Sub

    '-------------------------------------------------------------------------------------
    'Returns a copy of this collection, reusing the cached copy while it is still current
    '-------------------------------------------------------------------------------------
    Friend Function Clone() As CCompanySettingsCollection
        If m_Clone IsNot Nothing Then
            For Each kvp As KeyValuePair(Of UInt16, ICompanySettings) In m_CompanySettingsCollection
                Dim CloneSettings As ICompanySettings = Nothing
                If Not m_Clone.m_CompanySettingsCollection.TryGetValue(kvp.Key, CloneSettings) Then
                    m_Clone = Nothing
                    Exit For
                End If
                If DirectCast(CloneSettings, CCompanySettings).GetSettingsId <> DirectCast(kvp.Value, CCompanySettings).GetSettingsId Then
                    m_Clone = Nothing
                    Exit For
                End If
            Next
        End If
        If m_Clone Is Nothing Then
            m_Clone = New CCompanySettingsCollection(Me)
        End If
        Return m_Clone
    End Function

    '-------------------------------------------------------------------------------------
    'Releases any unused capacity of the list
    '-------------------------------------------------------------------------------------
    Friend Sub TrimEntries()
        If m_CompanySettingsCollection.Capacity > m_CompanySettingsCollection.Count Then
            m_CompanySettingsCollection.Capacity = m_CompanySettingsCollection.Count
        End If
    End Sub

    '-------------------------------------------------------------------------------------
    'Adds a settings model to the collection
    '-------------------------------------------------------------------------------------
    Public Sub Add(ByVal CompanySettings As FxBPricesInterfaces.ICompanySettings) Implements FxBPricesInterfaces.ICompanySettingsCollection.Add
        m_CompanySettingsCollection(ReadModelNumber(CompanySettings)) = CompanySettings
    End Sub

    '-------------------------------------------------------------------------------------
    'Returns the model number for a pricessettings model
    '-------------------------------------------------------------------------------------
    Friend Function ReadModelNumber(ByRef cs As FxBPricesInterfaces.ICompanySettings) As Integer
        ReadModelNumber = 0

        For Each PS As IPricesSettings In cs     'Go through each component of the settings model
            ReadModelNumber = CInt(PS.SettingsData(SettingValueTypes.SvtModel))
            Exit Function
        Next
    End Function


    '-------------------------------------------------------------------------------------
    'Returns the number of company model setting in the list
    '-------------------------------------------------------------------------------------
    Public ReadOnly Property Count() As Integer Implements FxBPricesInterfaces.ICompanySettingsCollection.Count
        Get
            Return m_CompanySettingsCollection.Count
        End Get
    End Property

    '-------------------------------------------------------------------------------------
    'Returns the requested settings model from the collection
    '-------------------------------------------------------------------------------------
    Default Public ReadOnly Property Item(ByVal ModelNumber As Integer) As FxBPricesInterfaces.ICompanySettings Implements FxBPricesInterfaces.ICompanySettingsCollection.Item
        Get
            Dim Result As FxBPricesInterfaces.ICompanySettings = Nothing
            If Not (m_CompanySettingsCollection.TryGetValue(ModelNumber, Result)) Then     'Deal with requests for feeds we don"t have one for
                Result = Nothing
            End If
            Item = Result
        End Get
    End Property

    '-------------------------------------------------------------------------------------
    'Returns the maximum date we have an entry for
    '-------------------------------------------------------------------------------------
    Public ReadOnly Property MaxEntryDate() As Date Implements FxBPricesInterfaces.ICompanySettingsCollection.MaxEntryDate
        Get
            MaxEntryDate = New DateTime(1900, 1, 1)
            For Each CS As FxBPricesInterfaces.ICompanySettings In m_CompanySettingsCollection.Values
                If CS.PricesSettings(SettingValueTypes.SvtPricesSettings).EntryDate > MaxEntryDate Then MaxEntryDate = CS.PricesSettings(SettingValueTypes.SvtPricesSettings).EntryDate
            Next
        End Get
    End Property

    '-------------------------------------------------------------------------------------
    'Removes the specified model from the collection
    '-------------------------------------------------------------------------------------
    Public Sub Remove(ByVal ModelNumber As Integer) Implements FxBPricesInterfaces.ICompanySettingsCollection.Remove
        m_CompanySettingsCollection.Remove(ModelNumber)
    End Sub

    '-------------------------------------------------------------------------------------
    'Returns a string containing the XML format of this collection
    '-------------------------------------------------------------------------------------
    Public Function ExportXML() As String Implements FxBPricesInterfaces.ICompanySettingsCollection.ExportXML
        Dim RL As New XmlDocument
        RL.AppendChild(RL.ImportNode(Me.BuildXmlNode(RL, False), True))        'Copy the node to become the root node
        Return RL.OuterXml
    End Function

    '-------------------------------------------------------------------------------------
    'Sets the values of this collection to match the passed-in XML format
    '-------------------------------------------------------------------------------------
    Public Sub ImportXML(ByVal Xml As String) Implements FxBPricesInterfaces.ICompanySettingsCollection.ImportXML
        FromXML(Xml, True)
    End Sub
    Private Sub FromXML(ByVal Xml As String, ByVal Replace As Boolean)
        Dim Doc As New XmlDocument
        Dim Node As XmlNode = Nothing
        If Len(Xml) > 0 Then
            Doc.LoadXml(Xml)
            If Doc.ChildNodes.Count > 0 Then
                If Doc.DocumentElement.Attributes.Count > 0 Then
                    Node = Doc.DocumentElement
                    ImportSettingsNode(Node, Replace)
                End If
            End If
        End If
    End Sub
    Public Property XMLFormat As FxBXMLFormat Implements ICompanySettingsCollection.XMLFormat
        Get
            Return m_XMLFormat
        End Get
        Set(ByVal value As FxBXMLFormat)
            m_XMLFormat = value
        End Set
    End Property

    '-------------------------------------------------------------------------------------
    'Returns the XML node holding the differences to the passed-in collection
    '-------------------------------------------------------------------------------------
    Friend Function BuildDiffXml(ByRef CompanySettingsCollection As FxBPricesInterfaces.ICompanySettingsCollection) As System.Xml.XmlNode
        Dim Node As XmlNode
        Dim XmlDoc As XmlDocument
        Dim SubNode As XmlNode = Nothing
        Dim CSList As SortedList(Of UInt16, ICompanySettings) = DirectCast(CompanySettingsCollection, CCompanySettingsCollection).CSList
        Dim CSBase As ICompanySettings
        Dim ModelNumber As Integer
        CSBase = Nothing
        XmlDoc = New XmlDocument
        If m_XMLFormat <> FxBXMLFormat.ExcludeReadOnly Then
            Node = modSharedFunctions.CreateElement(XmlDoc, modSharedFunctions.TagCompanySettings)
        Else
            Node = modSharedFunctions.CreateElement(XmlDoc, modSharedFunctions.TagSeries)
        End If
        For Each CS As ICompanySettings In CSList.Values      'Add the model settings to the XML node
            CS.XMLFormat = m_XMLFormat
            ModelNumber = ReadModelNumber(CS)
            If Me.m_CompanySettingsCollection.TryGetValue(ModelNumber, CSBase) Then       'Existing setting, but maybe some setting components are new
                CSBase.XMLFormat = m_XMLFormat
                SubNode = DirectCast(CSBase, CCompanySettings).SettingsData.MergeXml(DirectCast(CS, CCompanySettings).SettingsData)
                If SubNode IsNot Nothing Then
                    Node.AppendChild(XmlDoc.ImportNode(SubNode, True))
                End If
            Else                            'New setting
                SubNode = DirectCast(CS, CCompanySettings).SettingsData.ExportXml(XmlDoc, False)
                Node.AppendChild(XmlDoc.ImportNode(SubNode, True))
            End If
        Next
        BuildDiffXml = Node
    End Function

    '-------------------------------------------------------------------------------------
    'Returns the XML node for this object
    '-------------------------------------------------------------------------------------
    Friend Function BuildXmlNode(ByRef XML As XmlDocument, Optional ByVal ExportOrders As Boolean = False) As System.Xml.XmlNode
        Dim Node As XmlNode
        Dim CS As CCompanySettings = Nothing
        If m_XMLFormat <> FxBXMLFormat.ExcludeReadOnly Then
            Node = modSharedFunctions.CreateElement(XML, modSharedFunctions.TagCompanySettings)       'Get a new node to write our data to
        Else
            Node = modSharedFunctions.CreateElement(XML, modSharedFunctions.TagSeries)
        End If
        For Each CSBase As ICompanySettings In m_CompanySettingsCollection.Values      'Add the model settings to the XML node
            CSBase.XMLFormat = m_XMLFormat
            CS = DirectCast(CSBase, CCompanySettings)
            Node.AppendChild(XML.ImportNode(CS.SettingsData.ExportXml(XML, ExportOrders), True))    'Add the current model settings
        Next
        BuildXmlNode = Node
    End Function

    '-------------------------------------------------------------------------------------
    'Set values in the collection to match the contents of a passed-in XML node
    '-------------------------------------------------------------------------------------
    Friend Sub ImportSettingsNode(ByRef Node As XmlNode, ByVal Replace As Boolean)
        Dim CS As CCompanySettings = Nothing
        Dim Tag As String = Nothing
        Dim Existing As ICompanySettings = Nothing
        Dim ModelNumber As Integer
        Dim Wrapper As XmlNode
        Dim Doc As New XmlDocument
        If Node.Name <> modSharedFunctions.TagSeries And Node.Name <> modSharedFunctions.TagCompanySettings Then
            If m_XMLFormat = FxBXMLFormat.IncludeReadOnly Then
                Tag = modSharedFunctions.TagCompanySettings
            Else
                Tag = modSharedFunctions.TagSeries
            End If
            Wrapper = Doc.CreateNode(XmlNodeType.Element, Tag, "")
            Wrapper.AppendChild(Doc.ImportNode(Node, True))
            Node = Wrapper
        End If
        For Each SubNode As XmlNode In Node.ChildNodes
            ModelNumber = GetModulNumberFromNode(SubNode)
            Existing = Me(ModelNumber)
            If Existing IsNot Nothing Then
                CS = DirectCast(Existing, CCompanySettings)
            Else
                CS = New CCompanySettings(m_ICompanyPrices, Nothing)
            End If
            CS.SettingsData.ImportXmlNode(SubNode, Replace)
            Me.Add(CS)
        Next
    End Sub
    Private Function GetModulNumberFromNode(ByVal Subnode As XmlNode) As Integer
        If Subnode.ChildNodes.Count > 0 Then
            For Each sn As XmlNode In Subnode.ChildNodes
                If sn.Name = modSharedFunctions.TagModel Then
                    For Each cn As XmlNode In sn.ChildNodes
                        If cn.Name = modSharedFunctions.TagModelNo Then Return CInt(cn.InnerText)
                    Next
                End If
                If sn.Name = modSharedFunctions.TagPricesSettings Then
                    For Each xAtr As XmlAttribute In sn.Attributes
                        If xAtr.Name = modSharedFunctions.AttrModelNo Then Return CInt(xAtr.InnerText)
                    Next
                End If
            Next
        End If
    End Function
    '-------------------------------------------------------------------------------------
    'Returns the array of company models from the settings
    '-------------------------------------------------------------------------------------
    Public ReadOnly Property ModelNumbers() As Integer() Implements FxBPricesInterfaces.ICompanySettingsCollection.ModelNumbers
        Get
            Dim Result(m_CompanySettingsCollection.Keys.Count - 1) As Integer
            For Index As Integer = 0 To m_CompanySettingsCollection.Keys.Count - 1
                Result(Index) = m_CompanySettingsCollection.Keys(Index)
            Next
            Return Result
        End Get
    End Property

    Public Function ExportXmlDiff(CompanySettingsCollection As ICompanySettingsCollection) As String Implements ICompanySettingsCollection.ExportXmlDiff
        Return Me.BuildDiffXml(CompanySettingsCollection).OuterXml
    End Function

    Public Sub ImportXmlMerge(XML As String) Implements ICompanySettingsCollection.ImportXmlMerge
        Me.FromXML(XML, False)
    End Sub
    Public Shadows Property OnlyExportSettingsGIDs As Boolean Implements ICompanySettingsCollection.OnlyExportSettingsGIDs
        Get
            Return m_OnlyExportSettingsGIDs
        End Get
        Set(Value As Boolean)
            m_OnlyExportSettingsGIDs = Value
            For Each bs As ICompanySettings In m_CompanySettingsCollection.Values
                bs.OnlyExportSettingsGIDs = Value
            Next
        End Set
    End Property
    Public Shadows Property UseSettingsModel As Integer Implements ICompanySettingsCollection.UseSettingsModel
        Get
            Throw New Exception("")
        End Get
        Set(value As Integer)
            Throw New Exception("")
        End Set
    End Property

    '-------------------------------------------------------------------------------------
    'Returns a basic enumerator
    '-------------------------------------------------------------------------------------
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements FxBPricesInterfaces.ICompanySettingsCollection.GetEnumerator
        Return m_CompanySettingsCollection.Values.GetEnumerator
    End Function


End Class
End Namespace
