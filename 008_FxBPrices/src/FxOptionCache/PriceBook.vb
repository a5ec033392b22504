Imports FxBPrices
Imports FxBPricesInterfaces
Imports System.Xml

Namespace FxOptionCache
    ''' <summary>
    ''' The data of one settings model (CCompanySettings): prices settings by expiry and tenor, SAM values and
    ''' the model's labels. Revision moves on every change, so copies can tell whether they are current.
    ''' </summary>
    Friend Class PriceBook
        Implements IDisposable

        ''' <summary>
        ''' Handed on to every CPricesSettings built by ImportXmlNode, along with its Calendar.
        ''' </summary>
        Private ReadOnly _companyPrices As ICompanyPrices
        Private ReadOnly _samData As New Dictionary(Of SAMDataValues, Double)
        ''' <summary>
        ''' Settings kept in expiry order and keyed by expiry and tenor (see SettingsList); every
        ''' access locks its ICollection.SyncRoot.
        ''' </summary>
        Friend ReadOnly SettingsByDate As New SettingsList
        ''' <summary>
        ''' Copies compare this value only for equality, so wrapping past Integer.MaxValue does no
        ''' harm.
        ''' </summary>
        Friend Revision As Integer
        ''' <summary>
        ''' Exported as the company attribute only when it is not 0.
        ''' </summary>
        Friend ResultCode As Short
        Friend OnlyExportGids As Boolean
        Friend ExportTitle As String = ""
        Friend Label As String = ""
        Friend XmlFormat As FxBXMLFormat

        Friend Sub New(ByVal companyPrices As ICompanyPrices)
            _companyPrices = companyPrices
        End Sub

        ''' <summary>A copy with snapshots of the settings and the same revision.</summary>
        Friend Function Clone() As PriceBook
            Dim r As New PriceBook(_companyPrices) With {.Revision = Revision, .ResultCode = ResultCode, .OnlyExportGids = OnlyExportGids,
                .ExportTitle = ExportTitle, .Label = Label, .XmlFormat = XmlFormat}
            ' Each entry must be a CPricesSettings, or the cast throws InvalidCastException. The
            ' clone holds snapshots rather than the live settings, so later edits to this book do
            ' not reach it.
            SyncLock CType(SettingsByDate, ICollection).SyncRoot
                For Each kv In SettingsByDate
                    r.SettingsByDate.Put(kv.Key, CType(kv.Value, CPricesSettings).GetSnapshot())
                Next
            End SyncLock
            SyncLock CType(_samData, ICollection).SyncRoot
                For Each kv In _samData
                    ' SAM values are Doubles, so the clone gets its own copies of them.
                    r._samData(kv.Key) = kv.Value
                Next
            End SyncLock
            Return r
        End Function

        Private Sub Changed()
            ' VB checks integer overflow, so a plain Revision + 1 at Integer.MaxValue would throw;
            ' the value wraps to Integer.MinValue instead.
            Revision = If(Revision = Integer.MaxValue, Integer.MinValue, Revision + 1)
        End Sub

        Default Friend Property Item(ByVal expiry As Date) As IPricesSettings
            Get
                Dim r As IPricesSettings = Nothing
                SyncLock CType(SettingsByDate, ICollection).SyncRoot
                    ' When several tenors share an expiry, this returns the first one put; it
                    ' returns Nothing when no entry has that date.
                    SettingsByDate.TryGetValue(expiry, r)
                End SyncLock
                Return r
            End Get
            Set(value As IPricesSettings)
                SyncLock CType(SettingsByDate, ICollection).SyncRoot
                    ' Replaces only the entry with the same expiry and tenor, so a new tenor on an
                    ' existing day is added next to the old one.
                    SettingsByDate.Put(expiry, value)
                End SyncLock
                Changed()
            End Set
        End Property

        Default Friend ReadOnly Property Item(ByVal tenor As String) As IPricesSettings
            Get
                SyncLock CType(SettingsByDate, ICollection).SyncRoot
                    ' Values builds a fresh list in expiry order, and the lock is released on
                    ' return. The result is the earliest-expiring entry whose tenor matches
                    ' without regard to case, or Nothing.
                    Return SettingsByDate.Values.FirstOrDefault(Function(s) String.Equals(s.Tenor, tenor, StringComparison.OrdinalIgnoreCase))
                End SyncLock
            End Get
        End Property

        Friend Function GetSAMData(ByVal samType As SAMDataValues) As Double
            Dim v As Double
            ' A SAM value that was never set reads 0.
            _samData.TryGetValue(samType, v)
            Return v
        End Function

        Friend Sub SetSAMData(ByVal samType As SAMDataValues, ByVal value As Double)
            SyncLock CType(_samData, ICollection).SyncRoot
                _samData(samType) = value
            End SyncLock
            Changed()
        End Sub

        ''' <summary>
        ''' The model node: its labels and SAM values as attributes, and each prices settings node wrapped
        ''' with all its values and dates (the model number is its SvtModel value).
        ''' </summary>
        Friend Function ExportXml(ByVal doc As XmlDocument, ByVal exportOrders As Boolean) As XmlNode
            Dim node As XmlNode = CreateElement(doc, TagSettingsModel)
            ' An empty Label, ExportTitle or a ResultCode of 0 writes no attribute, so a reimport
            ' leaves those fields at their defaults.
            If Label.Length > 0 Then SetAttribute(node, AttrSymbol, Label)
            If ExportTitle.Length > 0 Then SetAttribute(node, AttrSettingsGID, ExportTitle)
            If ResultCode <> 0 Then SetAttribute(node, AttrCompanyID, ResultCode)
            SyncLock CType(_samData, ICollection).SyncRoot
                For Each kv In _samData
                    ' Str always writes a period as the decimal mark, whatever the culture, and
                    ' puts a leading space before values that are not negative.
                    SetAttribute(node, kv.Key.ToString(), Str(kv.Value))
                Next
            End SyncLock
            SyncLock CType(SettingsByDate, ICollection).SyncRoot
                For Each ps As CPricesSettings In SettingsByDate.Values
                    Dim wrap As XmlNode = CreateElement(doc, TagPricesSettings)
                    ' In GID-only mode the wrapper carries no dates or values, only the inner
                    ' settings node.
                    If Not OnlyExportGids Then
                        SetAttribute(wrap, AttrExpirationDate, CType(ps, IPricesSettings).ExpirationDate.ToString("o"))
                        SetAttribute(wrap, AttrEntryDate, CType(ps, IPricesSettings).EntryDate.ToString("o"))
                        ' GetValues lists every enum member, aliases included. The attribute check
                        ' stops two members that share a value, and so print the same name, from
                        ' writing it twice. Zero values are skipped because an unset value reads 0
                        ' anyway.
                        For Each t As SettingValueTypes In [Enum].GetValues(GetType(SettingValueTypes))
                            Dim v As Double = CType(ps, IPricesSettings).SettingsData(t)
                            If v <> 0 AndAlso wrap.Attributes(t.ToString()) Is Nothing Then SetAttribute(wrap, t.ToString(), Str(v))
                        Next
                    End If
                    ' These export flags are set on the live settings objects before BuildXml, so
                    ' the inner node follows this book's mode and the settings keep these flags
                    ' afterwards.
                    CType(ps, IPricesSettings).OnlyExportGIDs = OnlyExportGids
                    CType(ps, IPricesSettings).XMLFormat = XmlFormat
                    wrap.AppendChild(ps.BuildXml(doc))
                    node.AppendChild(wrap)
                Next
            End SyncLock
            Return node
        End Function

        ''' <summary>What differs in other against this book.</summary>
        Friend Function MergeXml(ByVal other As PriceBook) As XmlNode
            Dim d0 As New XmlDocument, d1 As New XmlDocument
            ' Each book is exported into its own document, without orders, before
            ' MergeXmlDocuments compares them.
            d0.AppendChild(ExportXml(d0, False))
            d1.AppendChild(other.ExportXml(d1, False))
            Return MergeXmlDocuments(d0, d1)
        End Function

        Friend Sub LoadXml(ByVal xml As String, ByVal replace As Boolean)
            ' Len of Nothing is 0, so a Nothing or empty string changes nothing, not even
            ' Revision.
            If Len(xml) = 0 Then Exit Sub
            ' With no resolver, external DTDs and entities are not fetched. Malformed XML throws
            ' before any state changes.
            Dim doc As New XmlDocument With {.XmlResolver = Nothing}
            doc.LoadXml(xml)
            ImportXmlNode(doc.DocumentElement, replace)
        End Sub

        Friend Sub ImportXmlNode(ByVal node As XmlNode, ByVal replace As Boolean)
            ' With replace, all settings and SAM values go first. Without it, the import merges:
            ' attributes overwrite fields, and settings replace entries with the same expiry and
            ' tenor.
            If replace Then
                SyncLock CType(SettingsByDate, ICollection).SyncRoot
                    SettingsByDate.Clear()
                End SyncLock
                SyncLock CType(_samData, ICollection).SyncRoot
                    _samData.Clear()
                End SyncLock
            End If
            For Each a As XmlAttribute In node.Attributes
                Dim sam As SAMDataValues
                If a.Name = AttrSymbol Then
                    Label = a.Value
                ElseIf a.Name = AttrSettingsGID Then
                    ExportTitle = a.Value
                ElseIf a.Name = AttrCompanyID Then
                    ResultCode = CShort(ParseInt16Safe(a.Value))
                ElseIf [Enum].TryParse(a.Name, sam) Then
                    SyncLock CType(_samData, ICollection).SyncRoot
                        _samData(sam) = ParseDoubleOrDefault(a.Value, 0)
                    End SyncLock
                End If
            Next
            For Each wrap As XmlNode In node.ChildNodes
                ' Only settings wrappers with an inner node are read; any other child is skipped.
                If wrap.Name <> TagPricesSettings OrElse wrap.FirstChild Is Nothing Then Continue For
                ' When there is no companyPrices, the calendar is Nothing as well.
                Dim ps As New CPricesSettings(_companyPrices, If(_companyPrices?.Calendar, Nothing))
                ps.ReadXmlNode(wrap.FirstChild, True)
                ' Wrapper attributes are applied after ReadXmlNode, so their dates and values win
                ' over those read from the inner node. A date that is not valid throws
                ' FormatException, and settings already put by this loop stay.
                For Each a As XmlAttribute In wrap.Attributes
                    Dim t As SettingValueTypes
                    If a.Name = AttrExpirationDate Then
                        ' RoundtripKind reads back the "o" format that ExportXml writes and keeps
                        ' the date's Kind.
                        CType(ps, IPricesSettings).ExpirationDate = Date.Parse(a.Value, Nothing, System.Globalization.DateTimeStyles.RoundtripKind)
                    ElseIf a.Name = AttrEntryDate Then
                        CType(ps, IPricesSettings).EntryDate = Date.Parse(a.Value, Nothing, System.Globalization.DateTimeStyles.RoundtripKind)
                    ElseIf [Enum].TryParse(a.Name, t) Then
                        ' This goes through the CPricesSettings default property, so each changed
                        ' value bumps that settings object's version.
                        ps(t) = ParseDoubleOrDefault(a.Value, 0)
                    End If
                Next
                SyncLock CType(SettingsByDate, ICollection).SyncRoot
                    ' Stored under the expiry left after the attributes; with a GID-only export
                    ' that is whatever ReadXmlNode set.
                    SettingsByDate.Put(CType(ps, IPricesSettings).ExpirationDate, ps)
                End SyncLock
            Next
            ' Called once per import, even when no attribute or settings node applied.
            Changed()
        End Sub

        Friend Sub Dispose() Implements IDisposable.Dispose
            SyncLock CType(SettingsByDate, ICollection).SyncRoot
                ' Only the settings are cleared; the SAM values and labels stay.
                SettingsByDate.Clear()
            End SyncLock
        End Sub
    End Class

    ''' <summary>
    ''' Prices settings in expiry order, one per expiry and tenor: two tenors expiring the same day (1M and the
    ''' fixed-expiry 1MF) both stay, the one put first ahead. Read by date, the first of that day; removed by date, all.
    ''' </summary>
    Friend Class SettingsList
        Inherits List(Of KeyValuePair(Of Date, IPricesSettings))

        Friend ReadOnly Property Values As List(Of IPricesSettings)
            Get
                ' A new list on each call, in expiry order, so callers can iterate it while the
                ' list itself changes.
                Return ConvertAll(Function(kv) kv.Value)
            End Get
        End Property

        ''' <summary>Puts the settings at that expiry, in place of the entry of that expiry and tenor.</summary>
        Friend Sub Put(ByVal expiry As Date, ByVal settings As IPricesSettings)
            Dim entry As New KeyValuePair(Of Date, IPricesSettings)(expiry, settings)
            ' Tenors are compared with =, so only an entry with the same day and the same tenor
            ' text is replaced.
            Dim i As Integer = FindIndex(Function(kv) kv.Key = expiry AndAlso kv.Value.Tenor = settings.Tenor)
            If i >= 0 Then
                Me(i) = entry
            Else
                ' The new entry goes before the first later expiry, after any entries of the same
                ' day. For example, putting March into [Feb, Apr] finds Apr at index 1 and inserts
                ' there; a new tenor on an existing day lands behind that day's entries.
                i = FindIndex(Function(kv) kv.Key > expiry)
                Insert(If(i < 0, Count, i), entry)
            End If
        End Sub

        Friend Function TryGetValue(ByVal expiry As Date, ByRef settings As IPricesSettings) As Boolean
            ' The first entry of that day is the one put earliest.
            Dim i As Integer = FindIndex(Function(kv) kv.Key = expiry)
            If i >= 0 Then settings = Me(i).Value
            Return i >= 0
        End Function

        Friend Overloads Function Remove(ByVal expiry As Date) As Boolean
            ' Removes every tenor of that day and returns True if at least one was there.
            Return RemoveAll(Function(kv) kv.Key = expiry) > 0
        End Function
    End Class
End Namespace
