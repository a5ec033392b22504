' Resolves the bridge server's host and checks the version it reports, computes New York–based FX
' opening and closing times, and loads the server's locale list. ResolveServerVersion performs a
' DNS lookup and calls GetVersion, which asks m_btConnector for version XML, caches the label in
' m_strServerVersion and compares it with MinimumServerVersion. ClosingDateTime reads the calendar
' string and hour offset from m_xmlResponses; OpeningDateTime steps back one day and reuses it.
' LocalesXmlAsString rebuilds m_locales from the connector's XML, and UpdateCalendar asks
' m_btRemote to refresh its calendar.
#Region "Imports"
Imports System.Xml
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces
Imports System.Net
Imports ElsymLogger
Imports FxBPrices
#End Region

Partial Public Class CBridgeTrader
    Implements IBridgeTrader, IDisposable, IBTConnector

#Region "Properties"

    'Cached server version (according to valrovio)
    Private m_strServerVersion As String

#End Region

    ''' <summary>
    ''' Resolve the server host and retrieve its version
    ''' </summary>
    ''' <param name="s"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ResolveServerVersion(ByVal s As String) As String
        Dim strVersion As String = ""
        Dim strHost As String = "" & s.ToLower() & ""
        Dim exLast As System.Exception = Nothing
        Dim hostEntry As IPHostEntry = Nothing

        Try
            ' A failed lookup is only logged; hostEntry stays Nothing and the Else branch queries
            ' the lowercased name directly.
            hostEntry = Dns.GetHostEntry(strHost)
        Catch ex As System.Exception
            LogException("", ex, LogLevel.LOG_WARN)
        End Try

        If hostEntry IsNot Nothing AndAlso hostEntry.HostName.Length > 0 Then
            Try
                strVersion = GetVersion("" & hostEntry.HostName)
            Catch ex As System.Exception
                exLast = ex
                LogMessage("" & hostEntry.HostName, LogLevel.LOG_WARN, False)
                ' Retries once unless the first failure reports the bridge as down; a successful
                ' retry clears exLast, so no error is raised afterwards.
                If Not exLast.Message.Contains(ERR_BRIDGETRADER_DOWN_TXT) Then
                    Try
                        strVersion = GetVersion("" & hostEntry.HostName)
                        exLast = Nothing
                    Catch exRetry As System.Exception
                        LogMessage("" & hostEntry.HostName, LogLevel.LOG_WARN, False)
                        exLast = exRetry
                    End Try
                End If
            End Try
        Else
            Try
                LogMessage("", LogLevel.LOG_WARN, False)
                strVersion = GetVersion("" & strHost)
            Catch ex As System.Exception
                exLast = ex
            End Try
        End If

        ' Turns the last failure into a COM-style error: timeout 10002, down 10005, otherwise
        ' connect 10001; the first matching test decides.
        If exLast IsNot Nothing Then
            If exLast.Message.Contains("") Or exLast.Message.Contains(ERR_BRIDGETRADER_TIMEOUT_TXT) Then
                Err.Raise(vbObjectError + 10002, _MyClassName, ERR_BRIDGETRADER_TIMEOUT_TXT)
            ElseIf exLast.Message.Contains(ERR_BRIDGETRADER_DOWN_TXT) Then
                Err.Raise(vbObjectError + 10005, _MyClassName, ERR_BRIDGETRADER_DOWN_TXT)
            Else
                Err.Raise(vbObjectError + 10001, _MyClassName, ERR_BRIDGETRADER_CONNECT_TXT)
            End If
        End If

        ' strVersion holds what GetVersion returns, which is the host name reported back by the
        ' connector, not the version label.
        LogMessage("" & strVersion, LogLevel.LOG_WARN, False)
        Return strVersion
    End Function

    ''' <summary>
    ''' VERYIMPORTANT
    ''' Used to force update json compiled class
    ''' </summary>
    ''' <remarks></remarks>
    Friend ReadOnly Property CalendarVersion() As Version
        Get
            ' The cast needs the calendar to be a CFXCalendar; Calendar itself throws when
            ' m_Calendar was never set.
            Return CType(Calendar, CFXCalendar).FXDays.Version
        End Get
    End Property
    Public ReadOnly Property Calendar() As IFXCalendar Implements BridgeTraderInterfaces.IBridgeTrader.Calendar
        Get
            If m_Calendar Is Nothing Then
                Throw New System.Exception("Calendar initialization failed")
            End If
            Return m_Calendar
        End Get
    End Property

    ''' <summary>
    ''' Ask the remote side to refresh its calendar
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateCalendar()
        ' CalendarVersion is read outside the Try, so an unset calendar reaches the caller as an
        ' exception instead of a logged warning.
        LogMessage("" & CalendarVersion.ToString() & "", LogLevel.LOG_WARN, False)
        Try
            ' Without a remote side nothing is refreshed; refresh failures are only logged.
            If m_btRemote IsNot Nothing Then
                m_btRemote.RefreshCalendar()
            End If
        Catch ex As System.Exception
            LogException("", ex, LogLevel.LOG_WARN)
        End Try
    End Sub

    ''' <summary>
    ''' From a date compute the dt of an opening time (ny week for example)
    ''' </summary>
    ''' <param name="referenceDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OpeningDateTime(ByVal referenceDate As Date) As Date Implements BridgeTraderInterfaces.IBridgeTrader.OpeningDateTime
        Dim hOffset As Integer = GetXmlInteger(m_xmlResponses, FX_ZONE_OFFSET, 0)
        ' The opening is taken as the closing time of the previous day.
        Dim dtOp As Date = referenceDate.AddDays(-1) 'sunday open whatever firsterDay is (-1 often, sunday open)

        Dim ianaZone As TimeZoneInfo = TimeZoneInfo.FindSystemTimeZoneById("America/New_York")
        ' When DST differs between the reference day and the day before, the offset moves the
        ' start in the matching direction; with hOffset 1, a reference in DST and the previous day
        ' not in DST, dtOp moves back one hour.
        If ianaZone.IsDaylightSavingTime(referenceDate) And Not ianaZone.IsDaylightSavingTime(dtOp) Then
            dtOp = dtOp.AddHours(-1 * hOffset)
        ElseIf Not ianaZone.IsDaylightSavingTime(referenceDate) And ianaZone.IsDaylightSavingTime(dtOp) Then
            dtOp = dtOp.AddHours(hOffset)
        End If

        Return ClosingDateTime(dtOp)
    End Function
    ''' <summary>
    ''' Parse calendar string in XML to return the next closing datetime from specified reference date
    ''' </summary>
    ''' <param name="referenceDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ClosingDateTime(ByVal referenceDate As Date) As Date Implements BridgeTraderInterfaces.IBridgeTrader.ClosingDateTime
        Dim dtClose As Date
        Dim tz As TimeZoneInfo = Nothing
        Dim bDst As Boolean = False
        Dim fxCalendar As String = XmlHelperSimpleGetValue(m_xmlResponses, FX_CALENDAR)
        Dim hOffset As Integer = GetXmlInteger(m_xmlResponses, FX_ZONE_OFFSET, 0)

        Try
            ' The close is built up from midnight of the reference day.
            dtClose = referenceDate.Date 'zero out time parts

            If String.IsNullOrEmpty(fxCalendar) OrElse fxCalendar.StartsWith("") Then
                tz = TimeZoneInfo.FindSystemTimeZoneById("America/New_York")
                bDst = False
                ' The time of day is parsed and applied only when that midnight is outside New
                ' York DST.
                If Not tz.IsDaylightSavingTime(dtClose) Then
                    'Parse calendar string (hours, then minutes and seconds)
                    Dim hClose As Integer = 0, mClose As Integer = 0, sClose As Integer = 0
                    ' Hours are the digits before the first "H"; with no "H", Substring throws and
                    ' the Catch falls back to the next midnight.
                    hClose = CInt(fxCalendar.Substring(0, fxCalendar.IndexOf("H")))
                    If fxCalendar.Length >= 5 Then
                        ' Minutes are the two characters right after the first "M", so "17HM30"
                        ' gives 17:30 with zero seconds.
                        mClose = CInt(fxCalendar.Substring(fxCalendar.IndexOf("M") + 1, 2))
                        If fxCalendar.IndexOf("S") <> fxCalendar.LastIndexOf("S") Then
                            ' Seconds are read only when the string holds two distinct "S"
                            ' characters, from the two characters after the last one.
                            sClose = CInt(fxCalendar.Substring(fxCalendar.LastIndexOf("S") + 1, 2))
                        End If
                    End If

                    'Try DST configuration
                    dtClose = dtClose.AddHours(hOffset)
                    ' Marks that the offset is already applied, which steers the two DST
                    ' corrections below.
                    bDst = True
                    ' This compares against midnight plus the offset, after the time of day is
                    ' added.
                    dtClose += New TimeSpan(hClose, mClose, sClose)
                    ' A reference at or after today's close rolls to tomorrow: with offset 0 and
                    ' close 17:00, a reference of 18:00 gives 17:00 the next day.
                    If referenceDate >= dtClose Then
                        dtClose = dtClose.AddDays(1)
                    End If
                End If
            ElseIf fxCalendar.StartsWith("H") Then
                If referenceDate >= dtClose Then
                    dtClose = dtClose.AddDays(1)
                End If
            Else
                ' Other calendar formats return plain midnight of the reference day.
                Return dtClose
            End If

            ' If no offset was applied yet but the close falls in DST, it is added now and the
            ' rollover is checked again.
            If Not bDst And tz.IsDaylightSavingTime(dtClose) Then
                dtClose = dtClose.AddHours(hOffset)
                If referenceDate >= dtClose Then
                    dtClose = dtClose.AddDays(1)
                End If
            End If
            ' If the offset was applied but the rolled-over close is outside DST, it is taken
            ' back.
            If bDst And Not tz.IsDaylightSavingTime(dtClose) Then
                dtClose = dtClose.AddHours(-1 * hOffset)
            End If

        Catch ex As System.Exception
            LogException("", ex, LogLevel.LOG_WARN)
            ' Any parsing or time-zone failure yields midnight of the following day.
            dtClose = referenceDate.Date.AddDays(1)
        End Try
        Return dtClose
    End Function

    ''' <summary>
    ''' Retrieve the version of the server
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetVersion(ByVal s As String) As String
        Dim xmlVersion As New XmlDocument
        Dim strReply As String = ""
        Dim strHostOut As String = ""
        Dim bstop As Boolean = False
        ' The connector call sits outside the Try, so its exceptions reach ResolveServerVersion
        ' and drive its retry logic.
        strReply = m_btConnector.Version(s, strHostOut)

        Try
            xmlVersion.LoadXml(strReply)
            m_strServerVersion = XmlHelperSimpleGetValue(xmlVersion, XML_TAG_LABEL_BRIDGE_VERSION)
            Dim arr() As String
            Dim arrMin() As String
            Dim j As System.Version
            Dim jmin As System.Version
            ' Exit Do makes this a single-pass check that is skipped when no version label was
            ' found.
            Do While (Len(m_strServerVersion) > 0)
                'Get the server version from XML
                arr = Split(m_strServerVersion, ".")
                arrMin = Split(MinimumServerVersion, ".")
                j = New System.Version(0, 0, 0, 0)
                jmin = New System.Version(0, 0, 0, 0)

                Try
                    j = New System.Version(CInt(arr(0)), CInt(arr(1)), CInt(arr(2)), 0)

                Catch ex As System.Exception
                End Try
                Try
                    jmin = New System.Version(CInt(arrMin(0)), CInt(arrMin(1)), CInt(arrMin(2)), 0)

                Catch ex As System.Exception
                End Try

                ' Compares major, minor, then build; the revision is ignored. Server 2.3.1 against
                ' a minimum of 2.3.0 passes, while 2.2.9 fails.
                If j.Major > jmin.Major Then
                    bstop = True
                ElseIf j.Major = jmin.Major Then
                    If j.Minor > jmin.Minor Then
                        bstop = True
                    ElseIf j.Minor = jmin.Minor Then
                        If j.Build >= jmin.Build Then bstop = True
                    End If
                End If

                Exit Do
            Loop
        Catch ex As Exception
            'Exceptions spawned by XML parser involve stopping the request before launching another one

        End Try
        ' An empty label, unreadable XML or a version below the minimum all raise the bridge-down
        ' error 10005.
        If Not bstop Then
            Err.Raise(vbObjectError + 10005, _MyClassName, ERR_BRIDGETRADER_DOWN_TXT)
            GetVersion = ""
            LogMessage("Getting server version on " & Left(strReply, 400), LogLevel.LOG_WARN, True)
        Else
            ' On success, the caller gets the host name the connector filled in.
            GetVersion = strHostOut
            LogMessage("Server version OK according to valrovio", LogLevel.LOG_WARN, False)
        End If
    End Function

    ''' <summary>
    ''' Retrieve the XML doc of locales and parse it
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LocalesXmlAsString(ByVal s As String)
        Dim xmlLocales As New XmlDocument
        Dim im As Short
        Dim oneLocale As IBridgeTraderLocale
        Dim strCart As String
        Try
            ' An empty argument means the locale XML is fetched from the connector.
            If Len(s) = 0 Then
                s = m_btConnector.Locales()
            End If

            xmlLocales.LoadXml(s)

            ' Each child of the root element becomes one CLocale, in document order.
            For Each Node As XmlNode In xmlLocales.DocumentElement.ChildNodes
                ' The array grows by one slot per node. With no nodes, m_locales keeps its
                ' previous contents.
                If im = 0 Then
                    ReDim m_locales(0)
                Else
                    ReDim Preserve m_locales(im)
                End If
                oneLocale = New CLocale
                ' Country defaults to an empty string when its tag is absent.
                oneLocale.Country = XmlHelperSimpleGetValue(Node, XML_TAG_LABEL_BRIDGE_LOCALES_COUNTRY, "")

                strCart = "en"
                ' Language falls back to "en" when its tag is absent.
                strCart = XmlHelperSimpleGetValue(Node, XML_TAG_LABEL_BRIDGE_LOCALES_LANG, strCart)
                oneLocale.Language = strCart

                m_locales(im) = oneLocale

                ' The index is a Short, so more than 32767 nodes overflow; the Catch then logs it,
                ' and the locales added so far are kept.
                im = CShort(im + 1)
            Next

        Catch ex As Exception
            LogException("", ex, LogLevel.LOG_WARN)
        End Try
    End Sub

End Class
