' Holds one company's price settings: a PriceBook of per-expiry IPricesSettings keyed by date,
' exposed through ICompanySettings. Lookups by date, month or tenor scan the book's SettingsByDate
' values while holding that collection's SyncRoot lock. A date with no stored entry gets a
' synthesized copy of a neighbouring entry. Week tenors reach the TOD and date lookups by nested
' calls, which works because SyncLock is reentrant on the same thread. SAM data comes from the
' company prices' configuration when available, otherwise from the PriceBook, and Clone hands out
' a cached copy until the revisions differ.
Imports FxBPricesInterfaces
Imports FxOptionCache
Imports System.Xml


Namespace FxBPrices
Partial Public Class CCompanySettings
    Implements IDisposable
    Implements ICompanySettings

    ''' <summary>
    ''' Backing store for every setting, lookup and XML export; it is shared with whoever passed it
    ''' to the Friend constructor.
    ''' </summary>
    Private mSettingsData As PriceBook
    Private mCompanyPrices As ICompanyPrices
    ''' <summary>
    ''' Taken from the company prices at construction; tenor lookups that need a calendar date
    ''' depend on it.
    ''' </summary>
    Private mCalendar As IFXCalendar
    ''' <summary>
    ''' Cached copy returned by Clone, kept only while its revision matches this instance's.
    ''' </summary>
    Private mSelfSettings As CCompanySettings
    Private mSymbol As ISymbol
    ''' <summary>
    ''' Set by Dispose so that the PriceBook is disposed at most once.
    ''' </summary>
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' Creates a fresh PriceBook for the company prices.
    ''' </summary>
    Public Sub New(ByRef r As ICompanyPrices)
        Me.New(r, Nothing)
    End Sub

    ''' <summary>
    ''' Reuses x as the backing book when given; this is how Clone wraps a copied book without
    ''' rebuilding it.
    ''' </summary>
    Friend Sub New(ByRef r As ICompanyPrices, ByRef x As PriceBook)
        mCompanyPrices = r
        If r IsNot Nothing Then
            mCalendar = r.Calendar
        End If
        If x Is Nothing Then
            mSettingsData = New PriceBook(mCompanyPrices)
        Else
            mSettingsData = x
        End If
    End Sub

    ''' <summary>
    ''' Any difference between the cached copy's revision and this book's revision makes a new copy.
    ''' Otherwise the same instance is returned on every call, so all callers share it.
    ''' </summary>
    Friend Function Clone() As ICompanySettings
        If (mSelfSettings Is Nothing) = False Then
            If mSelfSettings.mSettingsData.Revision <> mSettingsData.Revision Then
                mSelfSettings = Nothing
            End If
        End If
        If mSelfSettings Is Nothing Then
            mSelfSettings = New CCompanySettings(mCompanyPrices, mSettingsData.Clone())
        End If
        Return mSelfSettings
    End Function

    ''' <summary>
    ''' Prefers the company prices' symbol and reads the local field only when there are no company
    ''' prices.
    ''' </summary>
    Private ReadOnly Property Symbol() As ISymbol
        Get
            If Not mCompanyPrices Is Nothing Then
                Return mCompanyPrices.Symbol
            Else
                Return mSymbol
            End If
        End Get
    End Property

    Friend Function GetSettingsId() As Integer
        Return mSettingsData.Revision
    End Function

    Friend ReadOnly Property SettingsData() As PriceBook
        Get
            Return mSettingsData
        End Get
    End Property

    ''' <summary>
    ''' This and the other Private members marked Implements can only be reached through
    ''' ICompanySettings. Most of them pass straight through to the PriceBook.
    ''' </summary>
    Private Property CompanyID() As Short Implements ICompanySettings.CompanyID
        Get
            Return mSettingsData.ResultCode
        End Get
        Set(ByVal value As Short)
            mSettingsData.ResultCode = value
        End Set
    End Property

    Private Property OnlyExportSettingsGIDs() As Boolean Implements ICompanySettings.OnlyExportSettingsGIDs
        Get
            Return mSettingsData.OnlyExportGids
        End Get
        Set(ByVal value As Boolean)
            mSettingsData.OnlyExportGids = value
        End Set
    End Property

    ''' <summary>
    ''' Counts under the same lock the lookups use, so the result is not read while another thread
    ''' is changing the collection.
    ''' </summary>
    Private ReadOnly Property Count() As Integer Implements ICompanySettings.Count
        Get
            Dim theCount As Integer
            SyncLock CType(mSettingsData.SettingsByDate, ICollection).SyncRoot
                theCount = mSettingsData.SettingsByDate.Count
            End SyncLock
            Return theCount
        End Get
    End Property

    Friend Function GetEnumerator() As System.Collections.IEnumerator
        SyncLock CType(mSettingsData.SettingsByDate, ICollection).SyncRoot
            Return mSettingsData.SettingsByDate.Values.GetEnumerator()
        End SyncLock
    End Function

    Private Function System_Collections_IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' Starts from the default Date, so an empty book returns the earliest representable date.
    ''' </summary>
    Friend Function GetLatestEntryDate() As Date
        Dim r As Date = Nothing
        SyncLock CType(mSettingsData.SettingsByDate, ICollection).SyncRoot
            For Each y In mSettingsData.SettingsByDate.Values
                If y.EntryDate > r Then
                    r = y.EntryDate
                End If
            Next
        End SyncLock
        Return r
    End Function

    ''' <summary>
    ''' An exact match is returned as stored. Otherwise the scan stops at the first entry, in
    ''' enumeration order, whose expiration is after the requested day. If none is later, x is left
    ''' on the last entry visited, and an empty book leaves x Nothing and returns Nothing.
    ''' </summary>
    Private ReadOnly Property Item(ByVal ExpiryDate As Date) As IPricesSettings Implements ICompanySettings.Item, ICompanySettings.PricesSettings
        Get
            Dim r As IPricesSettings = mSettingsData.Item(ExpiryDate)
            If r Is Nothing Then
                Dim x As IPricesSettings = Nothing
                SyncLock CType(mSettingsData.SettingsByDate, ICollection).SyncRoot
                    For Each x In mSettingsData.SettingsByDate.Values
                        If x.ExpirationDate > ExpiryDate.Date Then Exit For
                    Next
                End SyncLock
                If x Is Nothing = False Then
                    ' The XML round trip gives an independent copy, so the retargeted date and
                    ' flag below never touch the stored entry; the values its XML does not carry
                    ' (volatility, rates, strike increment...) are copied over.
                    Dim tmp As String = x.ExportXml()
                    r = New CPricesSettings(mCompanyPrices, mCalendar)
                    r.ImportXml(tmp)
                    ' Fills only the values the import left at zero, so anything the XML carried
                    ' keeps its imported value.
                    For Each t As SettingValueTypes In [Enum].GetValues(GetType(SettingValueTypes))
                        If r.SettingsData(t) = 0 Then r.SettingsData(t) = x.SettingsData(t)
                    Next
                    ' The new expiry is the requested day plus the offset the source entry's date
                    ' indexer gives for that day.
                    r.ExpirationDate = ExpiryDate.Date + CType(x, CPricesSettings)(ExpiryDate.Date)
                    ' Marks the result as synthesized. Value 2 is nonzero, so the month and "_d"
                    ' lookups, which accept only zero, would skip it.
                    r.SettingsData(SettingValueTypes.heDefaultMonthlySetting) = 2
                End If
            End If
            Return r
        End Get
    End Property

    ''' <summary>
    ''' Returns the first entry, in enumeration order, whose expiration month equals Month and that
    ''' is not flagged by heDefaultMonthlySetting. It returns Nothing when no entry matches.
    ''' </summary>
    Private ReadOnly Property Item(ByVal Month As Short) As IPricesSettings Implements ICompanySettings.Item, ICompanySettings.PricesSettings
        Get
            Dim r As IPricesSettings = Nothing
            SyncLock CType(mSettingsData.SettingsByDate, ICollection).SyncRoot
                For Each x In mSettingsData.SettingsByDate.Values
                    Dim theDate As Date = x.ExpirationDate
                    If (theDate.Month = Month) _
                    And (x.SettingsData(SettingValueTypes.heDefaultMonthlySetting) = 0) Then
                        r = x
                        Exit For
                    End If
                Next
            End SyncLock
            Return r
        End Get
    End Property


    ''' <summary>
    ''' Tenors ending in "_x" count weeks and tenors ending in "_d" count real entries. Any other
    ''' tenor is looked up by name first and then through the calendar. The matched entry gets its
    ''' Tenor set to the requested string.
    ''' </summary>
    Private ReadOnly Property Item(ByVal Tenor As String, ByVal todayUTC As Date) As IPricesSettings Implements ICompanySettings.Item, ICompanySettings.PricesSettings
        Get
            Dim r As IPricesSettings = Nothing
            Dim theExpiryDate As Date
            SyncLock CType(mSettingsData.SettingsByDate, ICollection).SyncRoot
                ' This also covers the First call below, which would throw on an empty collection.
                If mSettingsData.SettingsByDate.Count = 0 Then Return Nothing
                Dim firstEntry As KeyValuePair(Of Date, IPricesSettings) = mSettingsData.SettingsByDate.First()
                ' When the first entry asks for it, the latest entry date across the book replaces
                ' the caller's date as the reference day.
                If firstEntry.Value.SettingsData(SettingValueTypes.heUseLatestEntryDate) <> 0 Then
                    todayUTC = Me.GetLatestEntryDate()
                End If
                Dim ccy1 As String = ""
                Dim ccy2 As String = ""
                ' A failure while reading the symbol leaves both currencies empty instead of
                ' failing the lookup.
                Try
                    Dim theSymbol As ISymbol = Me.Symbol
                    If theSymbol Is Nothing = False Then
                        ccy1 = theSymbol.CCY1
                        ccy2 = theSymbol.CCY2
                    End If
                Catch ex As Exception
                End Try
                If Right(Tenor, 2).Equals("_x") Then
                    ' A non-numeric prefix makes CInt throw out of the property.
                    Dim weeks As Integer = CInt(Tenor.Substring(0, Tenor.Length - 2))
                    ' The TOD entry's expiration supplies only the weekday to align to.
                    Dim ps As IPricesSettings = Me.Item("TOD", todayUTC)
                    If ps IsNot Nothing Then
                        Dim theDate As Date = mCalendar.ExpiryDate(todayUTC, "TOD", ccy1, ccy2).Date
                        ' For example, for "3_x", a TOD date on Monday with a TOD entry expiring
                        ' on a Friday moves to that Friday. Then 14 days are added, giving the
                        ' Friday two weeks later.
                        Do While theDate.DayOfWeek <> ps.ExpirationDate.DayOfWeek
                            theDate = theDate.AddDays(1)
                        Loop
                        If weeks > 1 Then
                            theDate = theDate.AddDays(CDbl((weeks - 1) * 7))
                        End If
                        ' Goes through the date lookup, so a missing date yields a synthesized
                        ' entry.
                        r = Me.Item(theDate)
                    End If
                ElseIf Right(Tenor, 2).Equals("_d") Then
                    ' For "2_d", the second entry with heDefaultMonthlySetting = 0 is returned. A
                    ' count of zero or less never matches and gives Nothing.
                    Dim i As Integer = 0
                    Dim months As Integer = CInt(Tenor.Substring(0, Tenor.Length - 2))
                    For Each x In mSettingsData.SettingsByDate.Values
                        If x.SettingsData(SettingValueTypes.heDefaultMonthlySetting) = 0 Then
                            i = i + 1
                            If i = months Then
                                r = x
                                Exit For
                            End If
                        End If
                    Next
                Else
                    r = mSettingsData.Item(Tenor)
                    If r Is Nothing Then
                        ' Only tenors the book does not hold by name need the calendar. The date
                        ' is then resolved, or synthesized, by the date lookup.
                        theExpiryDate = mCalendar.ExpiryDate(todayUTC, Tenor, ccy1, ccy2)
                        r = Me.Item(theExpiryDate)
                    End If
                End If 'if right ...
                If r Is Nothing = False Then
                    ' The cast assumes every result is a CPricesSettings. A stored entry returned
                    ' here keeps this tenor afterwards.
                    CType(r, CPricesSettings).Tenor = Tenor
                End If
            End SyncLock
            Return r
        End Get
    End Property

    ''' <summary>
    ''' Keyed by the settings' own expiration date, so a second settings object with the same date
    ''' replaces the first.
    ''' </summary>
    Private Sub Add(ByVal pSettings As IPricesSettings) Implements ICompanySettings.Add
        mSettingsData.Item(pSettings.ExpirationDate) = pSettings
    End Sub

    Private Property SamGID() As String Implements ICompanySettings.SamGID
        Get
            Return mSettingsData.ExportTitle
        End Get
        Set(ByVal value As String)
            mSettingsData.ExportTitle = value
        End Set
    End Property

    Private Property SymbolName() As String Implements ICompanySettings.Symbol
        Get
            Return mSettingsData.Label
        End Get
        Set(ByVal value As String)
            mSettingsData.Label = value
        End Set
    End Property

    Private Property XMLFormat() As FxBXMLFormat Implements ICompanySettings.XMLFormat
        Get
            Return mSettingsData.XmlFormat
        End Get
        Set(ByVal value As FxBXMLFormat)
            mSettingsData.XmlFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Serializes into a new, empty XmlDocument and returns the markup of the node the book
    ''' produces.
    ''' </summary>
    Private Function ExportXml() As String Implements ICompanySettings.ExportXml
        Dim doc As New XmlDocument()
        Return mSettingsData.ExportXml(doc, False).OuterXml
    End Function

    Private Function ExportXmlDiff(ByVal CompanySettings As ICompanySettings) As String Implements ICompanySettings.ExportXmlDiff
        ' The argument must be a CCompanySettings, because its PriceBook is read directly; another
        ' ICompanySettings implementation fails the cast.
        Return mSettingsData.MergeXml(CType(CompanySettings, CCompanySettings).mSettingsData).OuterXml
    End Function

    Private Function GetSAMData(ByVal samType As SAMDataValues) As Double Implements ICompanySettings.GetSAMData
        Return _getSAMData_(samType, False)
    End Function

    ''' <summary>
    ''' Lets callers choose whether to skip the account check, which the interface method always
    ''' performs.
    ''' </summary>
    Public Function _getSAMData(ByVal samType As SAMDataValues, ByVal r As Boolean) As Double
        Return _getSAMData_(samType, r)
    End Function

    Private Function _getSAMData_(ByVal samType As SAMDataValues, ByVal skipAccount As Boolean) As Double
        ' Any exception, including calls on cp when the company prices are not a CCompanyPrices,
        ' ends in a return of 0.
        Try
            Dim cp As CCompanyPrices = TryCast(Me.mCompanyPrices, CCompanyPrices)
            Dim gotAccount As Boolean = False
            Dim FIXName As String = Nothing
            Dim theSymbol As ISymbol = Nothing
            If skipAccount = False Then
                ' FIXName and theSymbol start as Nothing and are handed to ValidateAccount, whose
                ' success allows the account-specific reads below.
                If cp IsNot Nothing AndAlso cp.ValidateAccount(FIXName, theSymbol, False) Then
                    gotAccount = True
                End If
            End If
            If samType = SAMDataValues.sdField0 Then
                If gotAccount Then
                    Try
                        ' Double.MinValue is the default, so a result above it marks a configured
                        ' value. Otherwise, or on an error, the PriceBook value is used.
                        Dim val As Double = cp.GetConfigurationDouble(FIXName, theSymbol, "FieldValues", "[4097]", Double.MinValue, #9/9/9999#)
                        If (Double.IsNaN(val) = False) And (val > Double.MinValue) Then
                            Return val
                        End If
                    Catch ex As Exception
                    End Try
                End If
            ElseIf samType = SAMDataValues.sdField1 Then
                If gotAccount Then
                    Dim val As Double = cp.GetConfigurationDouble(FIXName, theSymbol, "FieldValues", "[4098]", Double.MinValue, #9/9/9999#)
                    ' Only a positive configured value overrides the PriceBook.
                    If val > 0 Then
                        Return val
                    End If
                End If
            ElseIf samType = SAMDataValues.sdNBQuotes Then
                If gotAccount Then
                    ' A configured value of 1 for this key forces 0 and bypasses the PriceBook
                    ' entirely.
                    If cp.GetConfigurationInt3(FIXName, theSymbol, "FieldValues", "[271]", Integer.MinValue) = 1 Then
                        Return 0
                    End If
                    Dim val As Double = cp.GetConfigurationDouble(FIXName, theSymbol, "FieldValues", "[270]", Double.MinValue, #9/9/9999#)
                    If val <> Double.MinValue Then
                        Return val
                    End If
                End If
            ElseIf samType = SAMDataValues.sdFullDepth Then
                If gotAccount Then
                    ' Uses the same override key and rule as the quotes branch, with a different
                    ' value key.
                    If cp.GetConfigurationInt3(FIXName, theSymbol, "FieldValues", "[271]", Integer.MinValue) = 1 Then
                        Return 0
                    End If
                    Dim val As Double = cp.GetConfigurationDouble(FIXName, theSymbol, "FieldValues", "[4096]", Double.MinValue, #9/9/9999#)
                    If val <> Double.MinValue Then
                        Return val
                    End If
                End If
            ElseIf samType = SAMDataValues.sdFixMessageSequenceNumber Then
                Try
                    Dim val As Double = cp.GetConfigurationDouble(FIXName, theSymbol, "FieldValues", "[34]", Double.MinValue, #9/9/9999#)
                    If (Double.IsNaN(val) = False) And (val > Double.MinValue) Then
                        Return val
                    End If
                    Return 0
                Catch ex As Exception
                    Return 0
                End Try
            End If
            ' This is reached when no configuration value applied, or for SAM types without a
            ' branch above.
            Return mSettingsData.GetSAMData(samType)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' ImportXml and ImportXmlMerge differ only in the flag passed to LoadXml.
    ''' </summary>
    Private Sub ImportXml(ByVal Xml As String) Implements ICompanySettings.ImportXml
        mSettingsData.LoadXml(Xml, True)
    End Sub

    Private Sub ImportXmlMerge(ByVal Xml As String) Implements ICompanySettings.ImportXmlMerge
        mSettingsData.LoadXml(Xml, False)
    End Sub

    Private Sub setSAMData(ByVal samType As SAMDataValues, ByVal newValue As Double) Implements FxBPricesInterfaces.ICompanySettings.setSAMData
        ' The getter reads this value only from configuration and never from the PriceBook, so a
        ' stored value would never be returned.
        If samType = SAMDataValues.sdFixMessageSequenceNumber Then
            Throw New Exception("This method cannot be used to set the FIX Message Sequence Number on Company Prices.")
        End If
        mSettingsData.SetSAMData(samType, newValue)
    End Sub

    Public Sub ClearSettings() Implements ICompanySettings.ClearSettings
        SyncLock CType(mSettingsData.SettingsByDate, ICollection).SyncRoot
            mSettingsData.SettingsByDate.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Only the date part is used as the key, so an entry stored under a time-of-day key is not
    ''' matched.
    ''' </summary>
    Friend Sub RemoveExpiry(ByVal tomorrowUTC As Date)
        SyncLock CType(mSettingsData.SettingsByDate, ICollection).SyncRoot
            mSettingsData.SettingsByDate.Remove(tomorrowUTC.Date)
        End SyncLock
    End Sub

#Region "IDisposable Support"
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The book is disposed only on an explicit Dispose, not from a finalizer path. The
        ' reference to the company prices is dropped in both cases.
        If Not Me.disposedValue Then
            If disposing Then
                mSettingsData.Dispose()
            End If

            mCompanyPrices = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
End Namespace
