' Holds the numeric, date and text settings used to build prices, keeps the numeric ones in a
' byte-keyed sorted list, and reads and writes them as XML in either a child-element or an
' attribute layout. Setters that change the GID, either date or the tenor drop the cached snapshot
' and advance a wrapping version counter, so GetSnapshot returns a detached copy that is rebuilt
' only after such a change. Import parses a string and ReadXmlNode picks the layout by the root's
' name. After reading, NextBusinessDay may move the expiration date through the calendar.
' BuildXmlDiff serializes this instance and another in one layout, passes both to
' MergeXmlDocuments and stamps the expiration date on a non-empty result.
Imports FxBPricesInterfaces
Imports System.Xml

Namespace FxBPrices
    ''' <summary>
    ''' Se obiecteaza a contine date ce reprezinta setarile utilizate la 
    ''' construirea preturilor CFXPrice
    ''' </summary>
    Partial Public Class CPricesSettings
        Implements IPricesSettings

        ''' <summary>
        ''' The calendar is taken from the company prices only when r is not Nothing. ClearAll then
        ''' resets the GID, dates, numeric list, snapshot and version, so a new instance starts at
        ''' version Integer.MinValue.
        ''' </summary>
        Public Sub New(ByRef r As ICompanyPrices)
            mCompanyPrices = r

            If Not r Is Nothing Then mCalendar = r.Calendar

            ClearAll()
        End Sub

        ''' <summary>
        ''' Chains to the public constructor first, so the calendar from r wins and x is used only
        ''' when r is Nothing or its Calendar is Nothing.
        ''' </summary>
        Friend Sub New(ByRef r As ICompanyPrices, ByVal x As IFXCalendar)
            Me.New(r)

            If mCalendar Is Nothing Then mCalendar = x
        End Sub

        ''' <summary>
        ''' Builds the snapshot copy. r must be a CPricesSettings, since both DirectCasts throw
        ''' InvalidCastException otherwise.
        ''' </summary>
        Private Sub New(ByRef r As IPricesSettings)
            ' Chaining through the company prices picks up their calendar, which the copy keeps
            ' even after mCompanyPrices is cleared below.
            Me.New(DirectCast(r, CPricesSettings).mCompanyPrices)

            mSettingsGID = r.SettingsGID
            mExpirationDate = r.ExpirationDate
            mEntryDate = r.EntryDate
            mOnlyExportGIDs = r.OnlyExportGIDs
            mXMLFormat = r.XMLFormat
            mTenor = r.Tenor
            ' Clearing the link leaves the copy with no reference back to the company prices.
            ' Tenor is written to the field directly, so the copy's version is not advanced here.
            mCompanyPrices = Nothing

            ' Copied after the assignments above, so the snapshot carries the source's version
            ' number exactly.
            mVersion = DirectCast(r, CPricesSettings).mVersion
            ' Walks every SettingValueTypes value and reads it through the interface. ClearAll in
            ' the chained constructor left an empty list, so the copy holds an entry only for each
            ' non-zero value.
            For Each x As Integer In System.Enum.GetValues(GetType(SettingValueTypes))
                Dim y As Double = r.SettingsData(CType(x, SettingValueTypes))
                If y <> 0 Then
                    mSettingsData(CByte(x)) = y
                End If
            Next
            ' Trims the list's spare capacity, since a snapshot is not expected to grow.
            If mSettingsData.Capacity > mSettingsData.Count Then
                mSettingsData.Capacity = mSettingsData.Count
            End If
        End Sub

        ''' <summary>
        ''' The counter is compared by value only, so wrapping past Integer.MaxValue still yields a
        ''' different number after each change.
        ''' </summary>
        Friend ReadOnly Property Version() As Integer
            Get
                Return mVersion
            End Get
        End Property

        Private Sub IncreaseVersionNumber()
            ' Wraps explicitly instead of overflowing. Under checked arithmetic, Integer.MaxValue
            ' + 1 would throw OverflowException.
            If mVersion = Integer.MaxValue Then
                mVersion = Integer.MinValue
            Else
                mVersion += 1
            End If
        End Sub

        ''' <summary>
        ''' Setting the same date is a no-op. A different date drops the cached snapshot and
        ''' advances the version, so the next GetSnapshot builds a fresh copy.
        ''' </summary>
        Private Property EntryDate As Date Implements IPricesSettings.EntryDate
            Get
                Return mEntryDate
            End Get
            Set(ByVal value As Date)
                If mEntryDate = value Then Exit Property

                mSnapshot = Nothing

                mEntryDate = value

                IncreaseVersionNumber()
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other setters, this one never skips the calendar step. An unchanged value
        ''' jumps to PostLoc, so NextBusinessDay still runs, for instance after the day adjustment
        ''' has changed since the date was set.
        ''' </summary>
        Private Property ExpirationDate As Date Implements IPricesSettings.ExpirationDate
            Get
                Return mExpirationDate
            End Get
            Set(ByVal value As Date)
                If mExpirationDate = value Then GoTo PostLoc

                mSnapshot = Nothing

                mExpirationDate = value

                IncreaseVersionNumber()
PostLoc:
                NextBusinessDay()
            End Set
        End Property

        ''' <summary>
        ''' Returns the TimeSpan of the cut-off time for the value "r" given 
        ''' </summary>
        ''' <param name="r">Used to determine the cut-off time</param>
        ''' <value>This property is READ-ONLY</value>
        ''' <returns>The cut-off time for the "r" date value</returns>
        Default Friend ReadOnly Property DefaultCutTime(ByVal r As Date) As TimeSpan
            Get
                ' The result is the expiration's own time of day unless a calendar exists and
                ' adjusting the expiration keeps its time. For example, with an expiration at
                ' 10:00 that AdjustDate leaves at 10:00, the time of AdjustDate(r) is returned
                ' instead.
                Dim s1 As Date = mExpirationDate
                Dim s2 As Date

                If mCalendar IsNot Nothing Then
                    s2 = DirectCast(mCalendar, CFXCalendar).AdjustDate(mExpirationDate)

                    If s2.TimeOfDay = s1.TimeOfDay Then
                        s1 = DirectCast(mCalendar, CFXCalendar).AdjustDate(r)
                    End If
                End If

                ' Only the time component is returned, so the date parts of s1 and r do not affect
                ' the result.
                Return s1.TimeOfDay
            End Get
        End Property

        ''' <summary>
        ''' Only BuildXml and BuildCompactXml read this flag. Changing it neither clears the
        ''' snapshot nor advances the version.
        ''' </summary>
        Private Property OnlyExportGIDs As Boolean Implements IPricesSettings.OnlyExportGIDs
            Get
                Return mOnlyExportGIDs
            End Get
            Set(ByVal value As Boolean)
                mOnlyExportGIDs = value
            End Set
        End Property

        ''' <summary>
        ''' Creates the copy lazily under the lock and reuses it until a setter or ClearAll sets
        ''' mSnapshot to Nothing. Callers may get the same instance on repeated calls.
        ''' </summary>
        Friend Function GetSnapshot() As IPricesSettings
            SyncLock mLock
                If mSnapshot Is Nothing Then mSnapshot = New CPricesSettings(Me)

                Return mSnapshot
            End SyncLock
        End Function

        ''' <summary>
        ''' The getter reads through _SettingsData with False, while the XML builders pass True. The
        ''' setter goes through the SettingValueTypes indexer like every other numeric write in this
        ''' class.
        ''' </summary>
        Private Property SettingsData(ByVal settingType As SettingValueTypes) As Double Implements IPricesSettings.SettingsData
            Get
                Return _SettingsData(settingType, False)
            End Get
            Set(ByVal value As Double)
                Me(settingType) = value
            End Set
        End Property

        Private Property SettingsGID As String Implements IPricesSettings.SettingsGID
            Get
                Return mSettingsGID
            End Get
            Set(ByVal value As String)
                If mSettingsGID = value Then Exit Property

                mSnapshot = Nothing

                mSettingsGID = value

                IncreaseVersionNumber()
            End Set
        End Property

        ''' <summary>
        ''' Selects the layout for BuildXml, BuildCompactXml and BuildXmlDiff: 0 gives child
        ''' elements, any other value gives attributes. Changing it does not touch the snapshot or
        ''' version.
        ''' </summary>
        Private Property XMLFormat() As FxBXMLFormat Implements IPricesSettings.XMLFormat
            Get
                Return mXMLFormat
            End Get
            Set(ByVal Value As FxBXMLFormat)
                mXMLFormat = Value
            End Set
        End Property

        ''' <summary>
        ''' The node from BuildXml is never appended to the document. OuterXml is read from the
        ''' detached node.
        ''' </summary>
        Private Function ExportXml() As String Implements IPricesSettings.ExportXml
            Dim x As New XmlDocument

            Return BuildXml(x).OuterXml
        End Function

        Private Function ExportXmlDiff(ByVal PricesSettings As IPricesSettings) As String Implements IPricesSettings.ExportXmlDiff
            Return BuildXmlDiff(PricesSettings).OuterXml
        End Function

        ''' <summary>
        ''' PricesSettings must be a CPricesSettings, or the DirectCast throws. Its XMLFormat is
        ''' changed for the duration of the call and set back before returning.
        ''' </summary>
        Friend Function BuildXmlDiff(ByRef PricesSettings As IPricesSettings) As XmlNode
            Dim mRetVal As XmlNode = Nothing
            Dim _X1 As CPricesSettings
            Dim mPSNode As XmlNode
            Dim _MTemp As XmlNode
            Dim _FXF As FxBXMLFormat
            Dim mDoc1 As New XmlDocument
            Dim mDoc2 As New XmlDocument
            Dim _Adjusted As Boolean

            SyncLock mLock
                ' The caller's format is saved so it can be restored after both documents are
                ' built in this instance's layout. That way the two trees have the same shape when
                ' they are compared.
                _FXF = PricesSettings.XMLFormat

                PricesSettings.XMLFormat = Me.XMLFormat

                _X1 = DirectCast(PricesSettings, CPricesSettings)

                ' When this instance's raw day adjustment is non-zero, it is raised by one while
                ' its own document is built and lowered again below. For a stored 2, this document
                ' carries 3 while the other keeps its own value.
                _Adjusted = _SettingsData(SettingValueTypes.OptionExpirationDayAdjustment, True) <> 0
                If _Adjusted Then
                    Me(SettingValueTypes.OptionExpirationDayAdjustment) = Me(SettingValueTypes.OptionExpirationDayAdjustment) + 1
                End If

                ' Each tree is built in and appended to its own document, so nodes are never
                ' shared between the two documents.
                mDoc1.AppendChild(BuildXml(mDoc1))
                mDoc2.AppendChild(_X1.BuildXml(mDoc2))

                mPSNode = MergeXmlDocuments(mDoc1, mDoc2)

                ' The expiration date is added only when the merged node carries some child or
                ' attribute. An empty result stays empty.
                If (mPSNode.ChildNodes.Count > 0) Or (mPSNode.Attributes.Count > 0) Then
                    If mXMLFormat <> 0 Then
                        SetAttribute(mPSNode, AttrExpirationDate, mExpirationDate)
                    Else
                        ' The element is created in mDoc2 and must be imported into the result's
                        ' owner document before it can be appended there.
                        _MTemp = mPSNode.OwnerDocument.ImportNode(CreateElement(mDoc2, ElemExpirationDate), True)
                        _MTemp.InnerText = CStr(mExpirationDate)
                        mPSNode.AppendChild(_MTemp)
                    End If
                End If

                ' Undoes the temporary increment so the stored adjustment is unchanged once the
                ' diff is built.
                If _Adjusted Then
                    Me(SettingValueTypes.OptionExpirationDayAdjustment) = Me(SettingValueTypes.OptionExpirationDayAdjustment) - 1
                End If

                mRetVal = mPSNode
                PricesSettings.XMLFormat = _FXF
            End SyncLock

            Return mRetVal
        End Function

        ''' <summary>
        ''' Replaces all current values with the parsed ones. ImportXmlMerge instead overwrites only
        ''' the names present in the XML and keeps the rest.
        ''' </summary>
        Private Sub ImportXml(ByVal Xml As String) Implements IPricesSettings.ImportXml
            Import(Xml, True)
        End Sub

        Private Sub ImportXmlMerge(ByVal Xml As String) Implements IPricesSettings.ImportXmlMerge
            Import(Xml, False)
        End Sub

        Private Sub Import(ByVal Expr As String, ByVal clear As Boolean)
            Dim mTheNode As XmlNode
            Dim mDoc As New XmlDocument

            mTheNode = Nothing

            ' An empty or Nothing string does nothing at all, so even a full import leaves the
            ' current values in place.
            If Len(Expr) > 0 Then
                ' With no resolver, LoadXml does not fetch external DTDs or entities referenced by
                ' the input.
                mDoc.XmlResolver = Nothing
                mDoc.LoadXml(Expr)

                ' The document element is taken as the settings node, past any leading
                ' declaration or comment.
                If mDoc.ChildNodes.Count > 0 Then
                    mTheNode = mDoc.DocumentElement
                End If

                ReadXmlNode(mTheNode, clear)
            End If
        End Sub

        ''' <summary>
        ''' r is the settings node and x requests a full clear first. The clear happens before the
        ''' Nothing check, so a null node with x True still resets the settings.
        ''' </summary>
        Friend Sub ReadXmlNode(ByRef r As XmlNode, ByVal x As Boolean)
            Dim xNode As XmlNode
            Dim xAttributes As XmlAttribute

            SyncLock mLock
                If x Then ClearAll()

                If r Is Nothing Then Exit Sub

                ' A root named SettingsAttributeNode is read from its attributes. Any other root
                ' is read from its child elements, and unknown names are ignored.
                If r.Name = SettingsAttributeNode Then
                    For Each xAttributes In r.Attributes
                        Select Case CStr(xAttributes.Name)
                            Case AttrBidStrike
                                Me(SettingValueTypes.BidStrike) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrNoVolatilityPrice
                                Me(SettingValueTypes.NoVolatilityPrice) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrCurrencyNotional
                                Me(SettingValueTypes.CurrencyNotional) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrDeliveryHour
                                Me(SettingValueTypes.DeliveryHour) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrOptionExpirationRounder
                                Me(SettingValueTypes.OptionExpirationRounder) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrOptionExpirationHour
                                Me(SettingValueTypes.OptionExpirationHour) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrOptionExpirationDayAdjustment
                                Me(SettingValueTypes.OptionExpirationDayAdjustment) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrCurrencyMultiplier
                                Me(SettingValueTypes.CurrencyMultiplier) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrMaximumStrike
                                Me(SettingValueTypes.MaximumStrike) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrOptionExpirationSecond
                                Me(SettingValueTypes.OptionExpirationSecond) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrHolidayDeliveryDayAdjustment
                                Me(SettingValueTypes.HolidayDeliveryDayAdjustment) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrAskStrike
                                Me(SettingValueTypes.AskStrike) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrMinimumStrike
                                Me(SettingValueTypes.MinimumStrike) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            Case AttrVegaIncrement
                                ' An unparsable value here falls back to 1 rather than 0, matching
                                ' BuildXml, which omits this setting when it equals 1.
                                Me(SettingValueTypes.VegaIncrement) = ParseDoubleOrDefault(xAttributes.Value, 1)

                            Case AttrBankBidAskSpread
                                Me(SettingValueTypes.BankBidAskSpread) = ParseDoubleOrDefault(xAttributes.Value, 0)

                            ' Going through the property clears the snapshot and advances the
                            ' version on a change, and also runs NextBusinessDay using the
                            ' adjustment read so far.
                            Case AttrExpirationDate
                                ExpirationDate = ParseDateString(xAttributes.Value)

                            Case AttrEntryDate
                                EntryDate = ParseDateString(xAttributes.Value)

                            Case AttrSettingsGID
                                SettingsGID = xAttributes.Value

                            Case AttrTenor
                                Tenor = xAttributes.Value

                        End Select
                    Next

                    ' Runs again once every attribute has been read, because the day adjustment
                    ' may come after the expiration date in the attribute order.
                    NextBusinessDay()
                Else
                    ' Child elements are read in document order. If a name repeats, the last
                    ' occurrence wins.
                    For Each xNode In r.ChildNodes
                        Select Case CStr(xNode.Name)
                            Case ElemBidStrike
                                Me(SettingValueTypes.BidStrike) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemNoVolatilityPrice
                                Me(SettingValueTypes.NoVolatilityPrice) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemCurrencyNotional
                                Me(SettingValueTypes.CurrencyNotional) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemDeliveryHour
                                Me(SettingValueTypes.DeliveryHour) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemOptionExpirationRounder
                                Me(SettingValueTypes.OptionExpirationRounder) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemOptionExpirationHour
                                Me(SettingValueTypes.OptionExpirationHour) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemOptionExpirationDayAdjustment
                                Me(SettingValueTypes.OptionExpirationDayAdjustment) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemCurrencyMultiplier
                                Me(SettingValueTypes.CurrencyMultiplier) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemMaximumStrike
                                Me(SettingValueTypes.MaximumStrike) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemOptionExpirationSecond
                                Me(SettingValueTypes.OptionExpirationSecond) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemHolidayDeliveryDayAdjustment
                                Me(SettingValueTypes.HolidayDeliveryDayAdjustment) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemAskStrike
                                Me(SettingValueTypes.AskStrike) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemMinimumStrike
                                Me(SettingValueTypes.MinimumStrike) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemVegaIncrement
                                Me(SettingValueTypes.VegaIncrement) = ParseDoubleOrDefault(xNode.InnerText, 1)

                            Case ElemBankBidAskSpread
                                Me(SettingValueTypes.BankBidAskSpread) = ParseDoubleOrDefault(xNode.InnerText, 0)

                            Case ElemExpirationDate
                                ExpirationDate = ParseDateString(xNode.InnerText)

                            Case ElemEntryDate
                                EntryDate = ParseDateString(xNode.InnerText)

                            Case ElemSettingsGID
                                SettingsGID = xNode.InnerText

                            Case ElemTenor
                                Tenor = xNode.InnerText

                        End Select
                    Next

                    ' Same final pass as in the attribute branch, so the adjustment applies
                    ' whichever order the elements come in.
                    NextBusinessDay()
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Acts only when a calendar exists, the day adjustment is positive and the expiration has
        ''' no time part. An expiration at 00:00 qualifies, while one at 10:30 is left alone.
        ''' </summary>
        Private Sub NextBusinessDay()
            If mCalendar Is Nothing Then Exit Sub

            If Me(SettingValueTypes.OptionExpirationDayAdjustment) > 0 And mExpirationDate.Date = mExpirationDate Then
                Dim s As Date = DirectCast(mCalendar, CFXCalendar).AdjustDate(mExpirationDate)
                ' The snapshot is dropped and the version advanced only if the calendar actually
                ' moved the date. The assignment below runs either way.
                If s <> mExpirationDate Then
                    mSnapshot = Nothing
                    IncreaseVersionNumber()
                End If
                mExpirationDate = s
            End If
        End Sub

#Region " Export XML "

        ''' <summary>
        ''' Returns a root node that is not appended to r. Each value at its default is skipped: OA
        ''' date 0, a zero number, an empty string, or VegaIncrement of 1.
        ''' </summary>
        Friend Function BuildXml(ByRef r As XmlDocument) As XmlNode
            Dim mRetVal As XmlNode
            Dim mNode As XmlNode

            If Me.mXMLFormat = 0 Then
                mNode = CreateElement(r, SettingsElementNode)

                If Len(mSettingsGID) > 0 Then AppendTextElement(r, mNode, ElemSettingsGID, mSettingsGID)

                ' With OnlyExportGIDs set, the output holds at most the GID.
                If Not mOnlyExportGIDs Then
                    ' Both dates are written through FormatDateKey. The reader turns them back
                    ' into dates with ParseDateString.
                    If mExpirationDate <> Date.FromOADate(0) Then AppendTextElement(r, mNode, ElemExpirationDate, FormatDateKey(mExpirationDate))

                    If mEntryDate <> Date.FromOADate(0) Then AppendTextElement(r, mNode, ElemEntryDate, FormatDateKey(mEntryDate))

                    If _SettingsData(SettingValueTypes.BidStrike, True) <> 0 Then AppendNumberElement(r, mNode, ElemBidStrike, _SettingsData(SettingValueTypes.BidStrike, True))

                    If _SettingsData(SettingValueTypes.NoVolatilityPrice, True) <> 0 Then AppendNumberElement(r, mNode, ElemNoVolatilityPrice, _SettingsData(SettingValueTypes.NoVolatilityPrice, True))

                    If _SettingsData(SettingValueTypes.CurrencyNotional, True) <> 0 Then AppendNumberElement(r, mNode, ElemCurrencyNotional, _SettingsData(SettingValueTypes.CurrencyNotional, True))

                    If _SettingsData(SettingValueTypes.DeliveryHour, True) <> 0 Then AppendNumberElement(r, mNode, ElemDeliveryHour, _SettingsData(SettingValueTypes.DeliveryHour, True))

                    If _SettingsData(SettingValueTypes.OptionExpirationRounder, True) <> 0 Then AppendNumberElement(r, mNode, ElemOptionExpirationRounder, _SettingsData(SettingValueTypes.OptionExpirationRounder, True))

                    If _SettingsData(SettingValueTypes.OptionExpirationHour, True) <> 0 Then AppendNumberElement(r, mNode, ElemOptionExpirationHour, _SettingsData(SettingValueTypes.OptionExpirationHour, True))

                    If _SettingsData(SettingValueTypes.OptionExpirationDayAdjustment, True) <> 0 Then AppendNumberElement(r, mNode, ElemOptionExpirationDayAdjustment, _SettingsData(SettingValueTypes.OptionExpirationDayAdjustment, True))

                    If _SettingsData(SettingValueTypes.CurrencyMultiplier, True) <> 0 Then AppendNumberElement(r, mNode, ElemCurrencyMultiplier, _SettingsData(SettingValueTypes.CurrencyMultiplier, True))

                    If _SettingsData(SettingValueTypes.MaximumStrike, True) <> 0 Then AppendNumberElement(r, mNode, ElemMaximumStrike, _SettingsData(SettingValueTypes.MaximumStrike, True))

                    If _SettingsData(SettingValueTypes.OptionExpirationSecond, True) <> 0 Then AppendNumberElement(r, mNode, ElemOptionExpirationSecond, _SettingsData(SettingValueTypes.OptionExpirationSecond, True))

                    If _SettingsData(SettingValueTypes.HolidayDeliveryDayAdjustment, True) <> 0 Then AppendNumberElement(r, mNode, ElemHolidayDeliveryDayAdjustment, _SettingsData(SettingValueTypes.HolidayDeliveryDayAdjustment, True))

                    If _SettingsData(SettingValueTypes.AskStrike, True) <> 0 Then AppendNumberElement(r, mNode, ElemAskStrike, _SettingsData(SettingValueTypes.AskStrike, True))

                    If _SettingsData(SettingValueTypes.MinimumStrike, True) <> 0 Then AppendNumberElement(r, mNode, ElemMinimumStrike, _SettingsData(SettingValueTypes.MinimumStrike, True))

                    If _SettingsData(SettingValueTypes.VegaIncrement, True) <> 1 Then AppendNumberElement(r, mNode, ElemVegaIncrement, _SettingsData(SettingValueTypes.VegaIncrement, True))

                    If _SettingsData(SettingValueTypes.BankBidAskSpread, True) <> 0 Then AppendNumberElement(r, mNode, ElemBankBidAskSpread, _SettingsData(SettingValueTypes.BankBidAskSpread, True))

                    If Not mTenor = "" Then AppendTextElement(r, mNode, ElemTenor, mTenor)
                End If
            Else
                ' The attribute layout uses the root name that ReadXmlNode checks to choose
                ' attribute parsing, so this output reads back the same way.
                mNode = CreateElement(r, SettingsAttributeNode)

                If Len(mSettingsGID) > 0 Then SetAttribute(mNode, AttrSettingsGID, mSettingsGID)

                If Not mOnlyExportGIDs Then
                    If mExpirationDate <> Date.FromOADate(0) Then SetAttribute(mNode, AttrExpirationDate, FormatDateKey(mExpirationDate))

                    If mEntryDate <> Date.FromOADate(0) Then SetAttribute(mNode, AttrEntryDate, FormatDateKey(mEntryDate))

                    If _SettingsData(SettingValueTypes.BidStrike, True) <> 0 Then SetAttribute(mNode, AttrBidStrike, _SettingsData(SettingValueTypes.BidStrike, True))

                    If _SettingsData(SettingValueTypes.NoVolatilityPrice, True) <> 0 Then SetAttribute(mNode, AttrNoVolatilityPrice, _SettingsData(SettingValueTypes.NoVolatilityPrice, True))

                    If _SettingsData(SettingValueTypes.CurrencyNotional, True) <> 0 Then SetAttribute(mNode, AttrCurrencyNotional, _SettingsData(SettingValueTypes.CurrencyNotional, True))

                    If _SettingsData(SettingValueTypes.DeliveryHour, True) <> 0 Then SetAttribute(mNode, AttrDeliveryHour, _SettingsData(SettingValueTypes.DeliveryHour, True))

                    If _SettingsData(SettingValueTypes.OptionExpirationRounder, True) <> 0 Then SetAttribute(mNode, AttrOptionExpirationRounder, _SettingsData(SettingValueTypes.OptionExpirationRounder, True))

                    If _SettingsData(SettingValueTypes.OptionExpirationHour, True) <> 0 Then SetAttribute(mNode, AttrOptionExpirationHour, _SettingsData(SettingValueTypes.OptionExpirationHour, True))

                    If _SettingsData(SettingValueTypes.OptionExpirationDayAdjustment, True) <> 0 Then SetAttribute(mNode, AttrOptionExpirationDayAdjustment, _SettingsData(SettingValueTypes.OptionExpirationDayAdjustment, True))

                    If _SettingsData(SettingValueTypes.CurrencyMultiplier, True) <> 0 Then SetAttribute(mNode, AttrCurrencyMultiplier, _SettingsData(SettingValueTypes.CurrencyMultiplier, True))

                    If _SettingsData(SettingValueTypes.MaximumStrike, True) <> 0 Then SetAttribute(mNode, AttrMaximumStrike, _SettingsData(SettingValueTypes.MaximumStrike, True))

                    If _SettingsData(SettingValueTypes.OptionExpirationSecond, True) <> 0 Then SetAttribute(mNode, AttrOptionExpirationSecond, _SettingsData(SettingValueTypes.OptionExpirationSecond, True))

                    If _SettingsData(SettingValueTypes.HolidayDeliveryDayAdjustment, True) <> 0 Then SetAttribute(mNode, AttrHolidayDeliveryDayAdjustment, _SettingsData(SettingValueTypes.HolidayDeliveryDayAdjustment, True))

                    If _SettingsData(SettingValueTypes.AskStrike, True) <> 0 Then SetAttribute(mNode, AttrAskStrike, _SettingsData(SettingValueTypes.AskStrike, True))

                    If _SettingsData(SettingValueTypes.MinimumStrike, True) <> 0 Then SetAttribute(mNode, AttrMinimumStrike, _SettingsData(SettingValueTypes.MinimumStrike, True))

                    If _SettingsData(SettingValueTypes.VegaIncrement, True) <> 1 Then SetAttribute(mNode, AttrVegaIncrement, _SettingsData(SettingValueTypes.VegaIncrement, True))

                    If _SettingsData(SettingValueTypes.BankBidAskSpread, True) <> 0 Then SetAttribute(mNode, AttrBankBidAskSpread, _SettingsData(SettingValueTypes.BankBidAskSpread, True))

                    If Not mTenor = "" Then SetAttribute(mNode, AttrTenor, mTenor)
                End If
            End If

            mRetVal = mNode

            Return mRetVal
        End Function

        ''' <summary>
        ''' Writes only the root and a non-zero day adjustment, in the same layout choice as
        ''' BuildXml.
        ''' </summary>
        Friend Function BuildCompactXml(ByRef r As XmlDocument) As XmlNode
            Dim mRetVal As XmlNode
            Dim mNode As XmlNode

            If Me.mXMLFormat = 0 Then
                mNode = CreateElement(r, SettingsElementNode)

                If _SettingsData(SettingValueTypes.OptionExpirationDayAdjustment, True) <> 0 Then AppendNumberElement(r, mNode, ElemOptionExpirationDayAdjustment, _SettingsData(SettingValueTypes.OptionExpirationDayAdjustment, True))
            Else
                mNode = CreateElement(r, SettingsAttributeNode)

                If _SettingsData(SettingValueTypes.OptionExpirationDayAdjustment, True) <> 0 Then SetAttribute(mNode, AttrOptionExpirationDayAdjustment, _SettingsData(SettingValueTypes.OptionExpirationDayAdjustment, True))
            End If

            mRetVal = mNode

            Return mRetVal
        End Function

#End Region

        ''' <summary>
        ''' The tenor, OnlyExportGIDs and XMLFormat are left as they were. The numeric list is
        ''' replaced with a new one rather than emptied.
        ''' </summary>
        Private Sub ClearAll()
            SyncLock mLock
                mSettingsData = New Collections.Generic.SortedList(Of Byte, Double)
                mSettingsGID = ""
                mExpirationDate = Date.FromOADate(0)
                mEntryDate = Date.FromOADate(0)
                mSnapshot = Nothing
                mVersion = Integer.MinValue
            End SyncLock
        End Sub

        ''' <summary>
        ''' The only public setter here. Like the GID and date setters, it skips equal values and
        ''' otherwise drops the snapshot and advances the version.
        ''' </summary>
        Public Property Tenor() As String Implements IPricesSettings.Tenor
            Get
                Return mTenor
            End Get
            Set(ByVal value As String)
                If mTenor = value Then Exit Property

                mSnapshot = Nothing

                mTenor = value

                IncreaseVersionNumber()
            End Set
        End Property

        ''' <summary>
        ''' The bound applies only to feed types whose enum value lies between OneTouch and
        ''' DoubleNoTouch inclusive. Every other feed type gets 0.
        ''' </summary>
        Private Function MinimumStrike(ByVal feedType As FeedTypes) As Double Implements IPricesSettings.MinimumStrike
            Dim mRetVal As Double

            Select Case feedType
                ' The range test uses the numeric order of the FeedTypes values, so any member
                ' declared between these two also matches.
                Case FeedTypes.OneTouch To FeedTypes.DoubleNoTouch
                    mRetVal = Me(SettingValueTypes.MinimumStrike)
                Case Else
                    mRetVal = 0
            End Select

            Return mRetVal
        End Function

        ''' <summary>
        ''' Uses the same feed-type range and the same 0 fallback as MinimumStrike.
        ''' </summary>
        Private Function MaximumStrike(ByVal feedType As FeedTypes) As Double Implements IPricesSettings.MaximumStrike
            Dim mRetVal As Double

            Select Case feedType
                Case FeedTypes.OneTouch To FeedTypes.DoubleNoTouch
                    mRetVal = Me(SettingValueTypes.MaximumStrike)
                Case Else
                    mRetVal = 0
            End Select

            Return mRetVal
        End Function

        Private mSettingsGID As String

#Region " Date-related settings "
        ' Data treated as Date
        Private mExpirationDate As Date
        ' Data treated as Date
        Private mEntryDate As Date
#End Region

#Region " Numeric settings "
        ' Data treated as Double
        Private mSettingsData As Collections.Generic.SortedList(Of Byte, Double) = New Collections.Generic.SortedList(Of Byte, Double)
#End Region

#Region "Boolean setting (global)"
        ''' <summary>
        ''' Read by BuildXml to limit output to the GID. It is copied into snapshots but is not
        ''' reset by ClearAll.
        ''' </summary>
        Private mOnlyExportGIDs As Boolean
#End Region

#Region " FxB XML Format "
        Private mXMLFormat As FxBXMLFormat
#End Region

        Private mTenor As String = ""

#Region " Local variables "
        ''' <summary>
        ''' Set to Nothing in snapshots, so only the live instance keeps this link.
        ''' </summary>
        Private mCompanyPrices As ICompanyPrices
        ''' <summary>
        ''' Used by DefaultCutTime and NextBusinessDay and cast to CFXCalendar there. When it is
        ''' Nothing, both skip calendar adjustment.
        ''' </summary>
        Private mCalendar As IFXCalendar
        ''' <summary>
        ''' Guards snapshot creation, ClearAll, ReadXmlNode and BuildXmlDiff. The property setters
        ''' do not take it.
        ''' </summary>
        Private mLock As New Object
        ''' <summary>
        ''' The cached copy from GetSnapshot. Any change to the GID, a date or the tenor sets it
        ''' back to Nothing.
        ''' </summary>
        Private mSnapshot As CPricesSettings = Nothing
        ''' <summary>
        ''' Starts at Integer.MinValue and wraps back to it after Integer.MaxValue, so it counts
        ''' changes and says nothing about their size.
        ''' </summary>
        Private mVersion As Integer = Integer.MinValue
#End Region

    End Class
End Namespace
