' Shared helpers for a pricing component: XML building and merging, culture-fixed parsing of dates
' and numbers, rounding and median, and a per-symbol time-ordered snapshot cache. The module
' fields are shared instances that the rest of the component reads. updateCache and getCache share
' a symbolCacheContainer: updateCache appends or overwrites minute-granular entries and prunes old
' ones, and getCache returns the latest entry at or before a requested time. Both lock the
' container and then the symbol's list, and FindHistoryIndex re-locks the same list.
Imports System.Xml
Imports FxBPricesInterfaces

Namespace FxBPrices

Public Module modSharedFunctions

    Friend ReadOnly RootNodeName As String = ""

	''' <summary>
	''' Fixed en-US culture, so ParseDoubleOrDefault reads a period as the decimal separator and a
	''' comma as a thousands separator, whatever the machine's culture.
	''' </summary>
	Public ReadOnly USCULTURE As New System.Globalization.CultureInfo("en-US")

    Friend Tolerance As Double = 0.00001
    ''' <summary>
    ''' Module fields initialize in textual order, so each object passed into a later constructor
    ''' (SpotPriceCache, VolStatusCache, VolStatusCacheSource, RateValues, and Tolerance itself)
    ''' must stay declared above the field that uses it.
    ''' </summary>
    Friend SpotPriceCache As New CPrices.spotPriceCacheBase(0, 0, 0)
    Friend PriceLevels As COptionQuote.priceDataLevels = COptionQuote.priceDataLevels.Create(SpotPriceCache, 0, Nothing)
    Friend ReadOnly ValueCache As New COptionQuote.valueCache(0, 0)
    Friend VolStatusCache As COptionQuote.volStatusCache = COptionQuote.volStatusCache.CreateCache(0, 0, COptionQuote.genericStatus.Failed, 0, 0)
    Friend VolCache As COptionQuote.volCache = COptionQuote.volCache.CreateCache(VolStatusCache)
    ''' <summary>
    ''' The Source pair is built like the pair above but passes Tolerance where the other passes
    ''' zeros.
    ''' </summary>
    Friend VolStatusCacheSource As COptionQuote.volStatusCache = COptionQuote.volStatusCache.CreateCache(Tolerance, Tolerance, COptionQuote.genericStatus.Failed, 0, 0)
    Friend VolCacheSource As COptionQuote.volCache = COptionQuote.volCache.CreateCache(VolStatusCacheSource)
    Friend ReadOnly RateValues As New COptionQuote.IRValues(0, 0)
    Friend ReadOnly InterestRateSet As New COptionQuote.InterestRates(RateValues)

    ''' <summary>
    ''' One saved snapshot for a symbol: validDate is the time the data applies to, dateAdded the
    ''' UTC time the entry was first created.
    ''' </summary>
    Public Class cacheData
        Public validDate As Date
        Public dateAdded As Date
        Public prices As FxBPricesInterfaces.IPrices
        Public settings As FxBPricesInterfaces.ICompanySettingsCollection
    End Class

    ''' <summary>
    ''' A symbol's snapshots, appended by updateCache so validDate normally rises from first to
    ''' last.
    ''' </summary>
    Public Class historyList
        Inherits LinkedList(Of cacheData)

        Public Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Maps a symbol to its snapshot list; callers lock it through its ICollection.SyncRoot.
    ''' </summary>
    Public Class symbolCacheContainer
        Inherits Dictionary(Of String, historyList)

        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Both fields start at offset 0, so LowInt overlays the first four bytes of Value, which on
    ''' little-endian platforms are the low 32 bits.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Explicit)> _
    Private Structure LongIntUnion
        <System.Runtime.InteropServices.FieldOffset(0)> _
        Public Value As Long
        <System.Runtime.InteropServices.FieldOffset(0)> _
        Public LowInt As Integer
    End Structure

    ''' <summary>
    ''' Selects which CPrices getter GetPriceForSource calls.
    ''' </summary>
    Friend Enum PriceSource As Integer
        RawRaw = 0
        SiteRaw = 1
        SiteCore = 2
        Trader = 3
    End Enum

    Friend Function CreateElement( _
    ByRef Document As Xml.XmlDocument, _
    ByVal Name As String _
    ) _
    As XmlNode

        Dim Node As XmlNode = Document.CreateNode(XmlNodeType.Element, Name, "")

        Return Node

    End Function
    Friend Sub SetAttribute( _
    ByRef Node As XmlNode, _
    ByVal strName As String, _
    ByVal objValue As Object _
        )
        Dim m_Document As XmlDocument = Node.OwnerDocument
        Dim anAttribute As XmlAttribute = m_Document.CreateAttribute(strName)
        ' Object is converted to String implicitly; SetNamedItem replaces any existing attribute
        ' of the same name, so repeated calls overwrite.
        anAttribute.Value = objValue
        Node.Attributes.SetNamedItem(anAttribute)
    End Sub
    Friend Function GetAttributeValue( _
    ByRef Node As XmlNode, _
    ByVal strName As String) As Object
        Dim objValue As Object
        ' A missing attribute yields Nothing; a present one yields its string value, even when
        ' blank.
        Dim oAttribute As XmlAttribute = Node.Attributes.GetNamedItem(strName)
        If oAttribute Is Nothing Then
            objValue = Nothing
        Else
            objValue = oAttribute.Value
        End If
        Return objValue
    End Function
    Friend Sub AppendNumberElement( _
    ByRef Document As Xml.XmlDocument, _
    ByRef Parent As Xml.XmlNode, _
    ByVal Name As String, _
    ByVal Value As Double _
    )
        ' Str always uses a period for decimals and puts a leading space before non-negative
        ' numbers, so 1.5 is written as " 1.5".
        AppendTextElement(Document, Parent, Name, Str(Value))
    End Sub

    Friend Sub AppendTextElement( _
    ByRef Document As Xml.XmlDocument, _
    ByRef Parent As Xml.XmlNode, _
    ByVal Name As String, _
    ByVal Value As String _
    )

        Dim Node As XmlNode = CreateElement(Document, Name)

        Node.InnerText = Value

        Parent.AppendChild(Node)

    End Sub

    Friend Function FormatDateKey(dtInput As Date) As String
        Dim output As String = Nothing
        ' Only year, month and day are compared with Date.MinValue, so the time of day does not
        ' affect the branch; both branches use the same format string.
        If dtInput.Month = Date.MinValue.Month And _
           dtInput.Year = Date.MinValue.Year And _
           dtInput.Day = Date.MinValue.Day Then
            output = dtInput.ToString("")
        Else
            output = dtInput.ToString("")
        End If
        Return output
    End Function

    Friend Function ParseDateString( _
    ByVal sInput As String _
    ) As Date

        Dim t As Date

        Dim Date1() As String
        Dim Date2() As String
        Dim dHours As String
        Dim dMinutes As String
        Dim dSeconds As String
        Dim isPM As Boolean
        Dim isAM As Boolean

        Dim sDate As String = ""
        Dim s As String = ""

        Dim lPosT As Short

        Try
            lPosT = InStr(sInput, "+")

            ' The slash or plain-time branch runs unless the text contains both a plus and a
            ' minus; only then is everything up to and including the first plus taken as the date
            ' part.
            If lPosT = 0 Or InStr(sInput, "-") = 0 Then
                If InStr(sInput, "/") <> 0 Then
                    ' A slash date is month/day/year, with any time after its first space.
                    sDate = Replace(sInput, "/", " ")
                    lPosT = InStr(sInput, " ")
                    If lPosT > 0 Then s = Mid(sInput, lPosT + 1)
                Else
                    ' Text with no slash is read entirely as a time, giving a time on the default
                    ' day of TimeSerial.
                    s = sInput
                End If
            Else
                sDate = Trim(Left(sInput, lPosT))
                s = Right(sInput, Len(sInput) - lPosT)
            End If

            dHours = "0"
            dMinutes = "0"
            dSeconds = "0"

            If Len(s) > 0 Then

                ' AM and PM are detected anywhere in the time text; the marker is then dropped by
                ' cutting at the first space.
                If InStr(UCase(s), "PM") > 0 Then
                    isPM = True
                End If

                If InStr(UCase(s), "AM") > 0 Then
                    isAM = True
                End If

                lPosT = InStr(s, " ")

                If lPosT > 0 Then
                    s = Trim(Left(s, lPosT))
                End If

                Date2 = Split(s, ":")

                ' A value with no colon, such as "14", throws on Date2(1); catching it keeps the
                ' hour and leaves minutes at "0".
                Try
                    dHours = Date2(0)
                    dMinutes = Date2(1)
                Catch ex As Exception

                End Try

                If UBound(Date2) > 1 Then
                    dSeconds = Date2(2)
                End If

                ' PM adds 12 below noon and AM turns 12 into 0: "2:30 PM" becomes 14:30 and "12:05
                ' AM" becomes 0:05.
                If isPM And CShort(dHours) < 12 Then
                    dHours = CStr(CShort(dHours) + 12)
                End If

                If isAM And dHours = "12" Then
                    dHours = "0"
                End If

            End If

            If Len(sDate) > 0 Then
                ' After slashes become spaces, items 0, 1 and 2 are month, day and year, passed to
                ' DateSerial as year, month, day.
                Date1 = Split(sDate, " ")
                t = CDate(DateSerial(CInt(Date1(2)), CInt(Date1(0)), CInt(Date1(1))) & " " & TimeSerial(CShort(dHours), CShort(dMinutes), CShort(dSeconds)))
            Else
                t = TimeSerial(CShort(dHours), CShort(dMinutes), CShort(dSeconds))
            End If

        Catch ex As Exception
            ' Any failure in conversion or splitting returns OLE Automation date zero instead of
            ' throwing.
            t = System.DateTime.FromOADate(0)
        End Try

        Return t

    End Function

    Friend Function ParseDoubleOrDefault( _
    ByVal sInput As String, _
    Optional ByVal Default_Renamed As Double = 0 _
    ) As Double

        Dim output As Double = Default_Renamed

        Try
            ' TryParse sets output to 0 on failure, so the default is restored; NumberStyles.Any
            ' also accepts thousands separators and a currency symbol, so "1,234.5" gives 1234.5.
            If Not Double.TryParse(sInput, System.Globalization.NumberStyles.Any, USCULTURE, output) Then
                output = Default_Renamed
            End If
        Catch exception As Exception
            output = Default_Renamed
        End Try

        Return output

    End Function

    Friend Function ParseInt16Safe( _
    ByVal sInput As String _
    ) As Short

        Dim output As Short = 0

        Try
            ' Val reads the leading number and ignores the rest ("12abc" gives 12); a value
            ' outside the Short range throws on conversion and the result stays 0.
            output = Val(sInput)
        Catch ex As Exception

        End Try

        Return output

    End Function

    Friend Function ParseInt32Safe( _
    ByVal sInput As String _
    ) As Integer

        Dim output As Integer = 0

        Try
            output = Val(sInput)
        Catch ex As Exception

        End Try

        Return output

    End Function

    Friend Function RoundToDecimals( _
        ByVal Value As Double, _
        Optional ByVal Decimals As Integer = 0 _
    ) _
    As Double

        If Decimals < 0 Or Decimals > 15 Then
            Throw New ArgumentOutOfRangeException("Decimals", "Значение должно быть между 0 и 15")
        End If

        ' Double.Equals treats NaN as equal to itself, so NaN and negative infinity both return 0;
        ' positive infinity reaches Math.Round.
        If Value.Equals(Double.NaN) Or Value.Equals(Double.NegativeInfinity) Then
            Return 0
        End If

        ' Midpoints round away from zero: 2.5 with 0 decimals gives 3, and -2.5 gives -3.
        Return Math.Round(Value, Decimals, MidpointRounding.AwayFromZero)

    End Function

    ''' <summary>
    ''' Builds a difference document from T0 to T1 under a root named like T0's first child.
    ''' Children equal in both are omitted, children only in T0 become empty elements, and children
    ''' only in T1 or whose text differs are deep-copied from T1. Attributes follow the same rule,
    ''' with T0-only attributes set to an empty string. The returned root still belongs to the new
    ''' document.
    ''' </summary>
    Friend Function MergeXmlDocuments( _
        ByRef T0 As Xml.XmlDocument, _
        ByRef T1 As XmlDocument _
    ) As XmlNode

        Dim Document As New XmlDocument()

        Document.AppendChild(CreateElement(Document, T0.ChildNodes(0).Name))

        For Each xnT0sl1 As XmlNode In T0.ChildNodes(0).ChildNodes

            Dim xnT1sl1 As XmlNode = T1.SelectSingleNode("" & xnT0sl1.Name)

            If xnT1sl1 Is Nothing Then
                Document.ChildNodes(0).AppendChild(CreateElement(Document, xnT0sl1.Name))
            End If

        Next
        For Each xnT1sl1 As XmlNode In T1.ChildNodes(0).ChildNodes

            Dim xnT0sl1 As XmlNode = T0.ChildNodes(0).SelectSingleNode("" & xnT1sl1.Name)

            If Not (xnT0sl1 Is Nothing) Then
                If xnT1sl1.InnerText = xnT0sl1.InnerText Then

                Else
                    Document.ChildNodes(0).AppendChild(Document.ImportNode(xnT1sl1, True))
                End If
            Else
                Document.ChildNodes(0).AppendChild(Document.ImportNode(xnT1sl1, True))
            End If

        Next
        For Each xnT0att1 As XmlAttribute In T0.ChildNodes(0).Attributes

            Dim xnT1att As XmlAttribute = T1.ChildNodes(0).Attributes(xnT0att1.Name)
            If xnT1att Is Nothing Then
                Dim xnaT0att1 As XmlNode = Document.ChildNodes(0)
                SetAttribute(xnaT0att1, xnT0att1.Name, "")
            End If

        Next

        For Each xnt1att As XmlAttribute In T1.ChildNodes(0).Attributes

            Dim xnT0att As XmlAttribute = T0.ChildNodes(0).Attributes(xnt1att.Name)
            If Not (xnT0att Is Nothing) Then
                If xnt1att.Value = xnT0att.Value Then

                Else
                    Dim xnaT0att1 As XmlNode = Document.ChildNodes(0)
                    SetAttribute(xnaT0att1, xnt1att.Name, xnt1att.Value)
                End If
            Else
                Dim xnaT0att1 As XmlNode = Document.ChildNodes(0)
                SetAttribute(xnaT0att1, xnt1att.Name, xnt1att.Value)
            End If

        Next

        Return Document.ChildNodes(0)

    End Function


    Friend Function GetMidPrice(ByRef prices As FxBPricesInterfaces.IPrices, source As PriceSource) As Double

		Dim output As Double = GetPriceForSource(prices, PriceValueTypes.REAL_BID, source)
		Dim ask As Double = GetPriceForSource(prices, PriceValueTypes.REAL_ASK, source)

		' The mid is the plain average of bid and ask from the same source: bid 1.1000 and ask
		' 1.1002 give 1.1001.
		output = (output + ask) / 2

		Return output

	End Function

	Private Function GetPriceForSource(ByRef prices As FxBPricesInterfaces.IPrices, ByVal pPriceValueType As PriceValueTypes, ByVal source As PriceSource) As Double

		Dim output As Double

		' The IPrices must be a CPrices, or the conversion throws; for a source value outside the
		' four cases the result stays 0.
		Dim px As CPrices = prices

        Select Case source
            Case PriceSource.RawRaw
                output = px.GetPrice(pPriceValueType)
            Case PriceSource.SiteRaw
                output = px.GetBasePrice(pPriceValueType)
            Case PriceSource.SiteCore
                output = px.GetCorePrice(pPriceValueType)
            Case PriceSource.Trader
                output = px.GetUnadjustedPrice(pPriceValueType)
        End Select

		Return output

	End Function


	Public Function IsENDate(ByVal value As String) As Boolean

		Dim dateString As DateTime

        Return modSharedFunctions.TryParseDateEnglish(value, dateString)

	End Function

	Public Function TryParseDateEnglish(ByVal value As String, ByRef result As DateTime) As Boolean

		Return TryParseDateEnglish(value, System.Globalization.DateTimeStyles.None, result, DateTime.MinValue)

	End Function

	Public Function TryParseDateEnglish(ByVal value As String, ByVal styles As System.Globalization.DateTimeStyles, ByRef result As DateTime, ByVal defaultValue As DateTime) As Boolean

        Try
            ' Invariant culture makes the result independent of the machine's culture; any
            ' exception, including a Nothing value, returns False and sets result to defaultValue.
            result = DateTime.Parse(value, System.Globalization.CultureInfo.InvariantCulture, styles)
            Return True
        Catch exception As FormatException
            result = defaultValue
            Return False
        Catch exception As Exception
            result = defaultValue
            Return False
        End Try

	End Function

	Public Function ParseExactDateEnglish(ByVal value As String, ByVal format As String) As DateTime

		' Throws FormatException when value does not match format exactly.
		Return DateTime.ParseExact(value, format, System.Globalization.CultureInfo.InvariantCulture)

	End Function

	Public Sub updateCache(ByVal symbol As String, ByVal newDateValid As Date, ByRef Prices As FxBPricesInterfaces.IPrices, ByRef Settings As FxBPricesInterfaces.ICompanySettingsCollection, ByRef cacheContainer As symbolCacheContainer, ByVal MaxMinutesToSave As Integer)

        'save on a per-symbol basis

        Dim halfMinuteEarlier As Date = New Date(newDateValid.Year, newDateValid.Month, _
                newDateValid.Day, newDateValid.Hour, newDateValid.Minute, 0)

        ' The line above truncates newDateValid to the start of its minute, so all updates within
        ' one minute share one entry.
        Dim history As historyList = Nothing

        SyncLock CType(cacheContainer, ICollection).SyncRoot

            If Not cacheContainer.TryGetValue(symbol, history) Then

                history = New historyList()
                cacheContainer.Add(symbol, history)

            End If

        End SyncLock

        ' The container lock is released before the symbol list is locked, so different symbols do
        ' not block each other while their lists are updated.
        If Not history Is Nothing Then

            SyncLock CType(history, ICollection).SyncRoot

                Dim doneForLastSaved As Boolean = True

                Dim lastSaved As cacheData = Nothing

                If history.Count > 0 Then

                    lastSaved = history.LastOrDefault()

                    ' If the last entry's minute equals the new minute, that entry is overwritten.
                    ' If the new minute starts before the last validDate, the update is dropped.
                    ' Otherwise a new entry is appended. With a last validDate of 10:15:20:
                    ' 10:15:50 overwrites, 10:16:05 appends, 10:14:30 is ignored. An empty list
                    ' always appends.
                    If New Date(lastSaved.validDate.Year, lastSaved.validDate.Month, _
                          lastSaved.validDate.Day, lastSaved.validDate.Hour, _
                          lastSaved.validDate.Minute, 0) = halfMinuteEarlier Then
                        doneForLastSaved = False
                    ElseIf halfMinuteEarlier < lastSaved.validDate Then
                        lastSaved = Nothing
                        doneForLastSaved = False
                    End If

                End If

                If (Not lastSaved Is Nothing) Or doneForLastSaved Then

                    If doneForLastSaved Then
                        lastSaved = New cacheData()
                        lastSaved.dateAdded = Date.UtcNow
                        history.AddLast(lastSaved)
                    End If

                    If Not Prices Is Nothing Then
                        ' Prices and settings must be CPrices and CCompanySettingsCollection; a
                        ' Nothing argument leaves the entry's existing value, which is Nothing on
                        ' a new entry.
                        lastSaved.prices = CType(Prices, CPrices).GetInnerPrices()
                    End If

                    If Not Settings Is Nothing Then
                        lastSaved.settings = CType(Settings, CCompanySettingsCollection).Clone()
                    End If

                    lastSaved.validDate = newDateValid

                    'we have more than one entry and need to remove the oldest....
                    If history.Count > 1 Then

                        ' Pruning keeps the latest entry at or before the cutoff. With entries
                        ' 10:00, 10:01, 10:02, 10:03 and 10:05, a max of 3 minutes and a new time
                        ' of 10:05, the cutoff is 10:02, its index is 2, and the two oldest are
                        ' removed, so a lookup at 10:02 still finds data.
                        If history.ElementAtOrDefault(0).validDate < newDateValid.AddMinutes(-1 * MaxMinutesToSave) Then

                            Dim removeUpTo As Integer = FindHistoryIndex(newDateValid.AddMinutes(-1 * MaxMinutesToSave), history) - 1

                            'so now start from beginning and remove up to 
                            'NOT INCLUDING the next element in the list
                            'that is within the Max PriorMinutes.
                            For i As Integer = 0 To removeUpTo
                                history.RemoveFirst()
                            Next

                        End If

                    End If

                End If

            End SyncLock

        End If

    End Sub


    Public Function getCache(ByVal symbol As String, ByVal asOfDate As Date, ByRef cacheContainer As symbolCacheContainer) As cacheData

        ' When the symbol is unknown or no entry is early enough, a new cacheData with Nothing
        ' prices and settings is returned, so callers must test its fields rather than the result
        ' for Nothing.
        Dim output As New cacheData

        Dim history As historyList = Nothing

        Dim tsk As Boolean = False

        SyncLock CType(cacheContainer, ICollection).SyncRoot

            tsk = cacheContainer.TryGetValue(symbol, history)

        End SyncLock

        If tsk Then

            'have a list

            If Not history Is Nothing Then

                SyncLock CType(history, ICollection).SyncRoot

                    Dim indx As Integer = FindHistoryIndex(asOfDate, history)

                    If indx >= 0 Then
                        ' The shared entry itself is returned, so a later updateCache within the
                        ' same minute changes the object the caller holds.
                        output = history.ElementAtOrDefault(indx)
                    End If

                End SyncLock

            End If

        End If

        Return output

    End Function

    ''' <summary>
    ''' Returns the index of the last entry whose validDate is at or before asOfDate, or -1 if none
    ''' is. Because entries are appended in rising order, this is the most recent usable snapshot.
    ''' </summary>
    Private Function FindHistoryIndex(ByVal asOfDate As Date, ByRef history As historyList) As Integer

        Dim indx As Integer

        Dim output As Integer = -1

        ' Monitor locks are re-entrant, so callers that already hold this list's lock can enter
        ' again without deadlock.
        SyncLock CType(history, ICollection).SyncRoot

            Dim maxIndex As Integer = history.Count - 1

            For indx = 0 To maxIndex
                If history.ElementAtOrDefault(indx).validDate <= asOfDate Then
                    output = indx
                End If
            Next

        End SyncLock

        Return output

    End Function

	Public Function LongToIntegerNoOverflow(ByVal value As Long) As Integer

		Dim v As New LongIntUnion
		' Discards the high 32 bits instead of throwing: 4294967295 gives -1, and 4294967301 gives
		' 5.
		v.Value = value

		Return v.LowInt

	End Function


	Friend Function GetMedian(ByRef values As List(Of Double)) As Double

		Dim i As Integer

		Dim output As Double = 0
		If values.Count > 0 Then

			' Sorting changes the caller's list in place. For 3, 1, 2, 4 the sorted list is 1, 2,
			' 3, 4, i is 2 and the median is (3 + 2) / 2 = 2.5. An empty list returns 0.
			values.Sort()
			i = values.Count \ 2
			If (values.Count Mod 2) = 0 Then

				output = (values.ElementAt(i) + values.ElementAt(i - 1)) / 2

			Else

				output = values.ElementAt(i)

			End If

		End If

		Return output

	End Function

End Module

End Namespace
