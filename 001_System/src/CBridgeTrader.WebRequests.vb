' Sends an HTTP GET or POST to a trading server and returns the body as a string, raising numbered
' VB errors when the request cannot be completed or the server answers with the error prefix.
' GetWebPage starts the request asynchronously, and GetResponseCallback and ReadCallback then fill
' a shared RequestState buffer-by-buffer until the stream ends or fails. Meanwhile the calling
' thread polls that state's IsComplete flag until the timeout passes. Separately,
' LoadUserPreferences parses a preferences XML string into objXMLDoc.
Imports System.Text
Imports Newtonsoft
Imports System.Net
Imports System.Runtime.InteropServices
Imports FxBPrices
Imports Synchronizer
Imports System.IO
Imports ElsymLogger
Imports BridgeTraderInterfaces
Imports System.Xml
Imports FxBPricesInterfaces
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Web
Imports System.Reflection

Partial Public Class CBridgeTrader
    Implements BridgeTraderInterfaces.IBridgeTrader
    Implements IDisposable
    Implements IBTConnector

    ''' <summary>
    ''' Holds the document parsed by LoadUserPreferences; it is replaced on each call.
    ''' </summary>
    Private objXMLDoc As XmlDocument
    ''' <summary>
    ''' Size of each asynchronous read from the response stream, shared by both callbacks.
    ''' </summary>
    Private Const BUFF_SIZE As Integer = 1024

    Public Function GetUserAgent() As String
        ' A Static local in an instance method, so the string is built once per object and reused
        ' on later calls.
        Static strUserAgent As String = ""

        If strUserAgent.Length = 0 Then
            Dim myFVI As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location)

            strUserAgent = "BT/" & myFVI.FileVersion & " (Windows " & Environment.OSVersion.Version.Major & "." & Environment.OSVersion.Version.Minor & "; .NET CLR " & Environment.OSVersion.Version.ToString() & ")"

            strUserAgent = strUserAgent & " C++/#Changeset/" & GetComponentAssembly().GetName().Name & " (DLL)/" & ExeVersion.ToString()
        End If

        Return strUserAgent
    End Function

    ''' <summary>
    ''' Instance shortcut that passes this object as the logger, locale and callback owner.
    ''' </summary>
    Private Function GetWebPage(ByVal siteURL As String, ByVal URI As String, ByVal queryString As String, ByVal method As btlGetPost, ByVal lngTimeout_ms As Integer, Optional ByRef siteURLOutput As String = "", Optional ByVal isBTServer As Boolean = True) As String
        Return CBridgeTrader.GetWebPage(Me, siteURL, URI, queryString, method, lngTimeout_ms, siteURLOutput, isBTServer)
    End Function

    Public Shared Function GetWebPage(ByRef btl As CBridgeTrader, ByVal siteURL As String, ByVal URI As String, ByVal queryString As String, ByVal method As btlGetPost, ByVal lngTimeout_ms As Integer, Optional ByRef siteURLOutput As String = "", Optional ByVal isBTServer As Boolean = True) As String
        Dim funcTime As DateTime = Now

        Dim strResponse As String
        Dim objWebRequest As HttpWebRequest
        Dim objAsyncContainer As RequestState
        Dim strTimeoutStart As DateTime
        Dim strSendToSite As String
        Dim URL As String
        Dim referer As String
        Dim lngHttpRequest As Integer

        strResponse = ""
        strSendToSite = ""
        referer = ""

        ' Forces the path to start with "/t6?", so a bare "a=1" becomes "/t6?a=1" and later
        ' parameters can be joined with "&".
        If Left(URI, 4) <> "/t6?" Then
            URI = "/t6?" + URI
        End If

        URL = siteURL & URI

        ' ServicePointManager settings are process-wide, so this and the TLS flag below affect
        ' every later request in the process.
        System.Net.ServicePointManager.Expect100Continue = True

        If Left(URL, Len("http://")) = "http://" Then
            strSendToSite = Right(URL, Len(URL) - Len("http://"))
            referer = "http://"
            ' Or-ing keeps whichever protocols were already enabled.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
        ElseIf Left(URL, Len("")) = "" Then
            ' Any other URL has seven characters stripped, the length of "NOTUSED".
            strSendToSite = Right(URL, Len(URL) - Len("NOTUSED"))
            referer = "http://"
        End If

        If InStr(strSendToSite, "/") > 0 Then
            strSendToSite = Left(strSendToSite, InStr(strSendToSite, "/") - 1)
        End If

        If isBTServer Then
            If Len(queryString) > 0 Then
                queryString &= "&"
            End If
            ' Appends milliseconds since 2000-01-01 UTC (one day after would give 86400000), so
            ' repeated calls send different query strings.
            queryString = queryString & "t=" & DateTime.UtcNow.Subtract(New DateTime(2000, 1, 1)).TotalMilliseconds
        End If

        If method = btlGetPost.btlGet Then
            ' The "?" already comes from the "/t6?" prefix. For example, URI "a=1" with query
            ' "b=2" gives ".../t6?a=1&b=2&t=...".
            URL = URL & "&" & queryString
        End If

        objWebRequest = WebRequest.Create(URL)
        objWebRequest.UserAgent = btl.GetUserAgent()
        objWebRequest.Referer = referer + strSendToSite
        objWebRequest.Timeout = lngTimeout_ms

        If isBTServer Then
            objWebRequest.CookieContainer = New CookieContainer()
            ' Both cookies are scoped to the request host with path "/", carrying the current
            ' locale's language and country.
            objWebRequest.CookieContainer.Add(New Cookie("Language", CType(btl, IBridgeTrader).CurrentLocale.Language, "/", objWebRequest.RequestUri.Host))
            objWebRequest.CookieContainer.Add(New Cookie("Country", CType(btl, IBridgeTrader).CurrentLocale.Country, "/", objWebRequest.RequestUri.Host))
        End If

        If method <> btlGetPost.btlGet Then
            objWebRequest.Method = "POST"
            objWebRequest.ContentLength = queryString.Length
            objWebRequest.ContentType = "application/x-www-form-urlencoded"

            ' Write the data to be posted
            Dim streamOut As StreamWriter = Nothing

            ' If writing the body fails, it is logged and re-raised as error 10001; Finally still
            ' closes the writer.
            Try
                streamOut = New StreamWriter(objWebRequest.GetRequestStream())
                streamOut.Write(queryString)
            Catch ex As Exception
                btl.LogException("Web request stream", ex, LogLevel.Minimum)

                Err.Raise(vbObjectError + 10001, modBridgeTraderHelper.ERR_SOURCE, modBridgeTraderHelper.ERR_COULD_NOT_COMPLETE_REQUEST)
            Finally
                If Not streamOut Is Nothing Then
                    streamOut.Close()
                End If
            End Try
        Else
            objWebRequest.Method = "GET"
            objWebRequest.ContentType = "application/x-www-form-urlencoded"
        End If

        objAsyncContainer = New RequestState()

        objAsyncContainer.Request = objWebRequest
        ' Started outside the caller's synchronization context: Mono posts the request's completion
        ' to it, and a UI thread waiting in the loop below would never run it.
        Dim callerContext As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        ' The callback chain runs on other threads and reports back only through
        ' objAsyncContainer.
        objWebRequest.BeginGetResponse(New AsyncCallback(AddressOf btl.GetResponseCallback), objAsyncContainer)
        ' Restores the caller's context so the change is not visible after this call.
        Threading.SynchronizationContext.SetSynchronizationContext(callerContext)

        strTimeoutStart = Now
        ' Ends when a callback marks completion or the timeout elapses. A timeout itself raises
        ' nothing here, so whatever text has been read so far is returned.
        Do While Not objAsyncContainer.IsComplete And Now.Subtract(strTimeoutStart).TotalMilliseconds <= lngTimeout_ms
            Threading.Thread.Sleep(5)
        Loop

        Try
            strResponse = objAsyncContainer.RequestData.ToString()
            Dim funcEndTime As DateTime = Now
            ' Elapsed time covers the whole call, including request setup, not just the wait.
            lngHttpRequest = CInt(funcEndTime.Subtract(funcTime).TotalMilliseconds)

            btl.LogMessage("Web client URL " & Len(strResponse) & " characters " & lngHttpRequest & " milliseconds", LogLevel.Minimum, False)

            ' Address is the final URI after any redirect, so this differs from siteURL after a
            ' redirect or when siteURL has a path, port or trailing slash.
            siteURLOutput = objWebRequest.Address.Scheme & System.Uri.SchemeDelimiter & objWebRequest.Address.Host

            If siteURL <> siteURLOutput Then
                btl.LogMessage("Requested timeout " & siteURLOutput, LogLevel.Minimum, False)
            End If

            btl.RecordTiming("", "GetWebPage.asynch", method.ToString(), URI, lngHttpRequest)
        Catch ex As Exception
            ' When a callback already recorded an exception, this error is left to the status
            ' check below instead.
            If objAsyncContainer.RequestException Is Nothing Then
                btl.LogException("Could not connect to site", ex, LogLevel.Minimum)
                btl.RecordException("", ex.Message, False)
                Err.Raise(vbObjectError + 10001, modBridgeTraderHelper.ERR_SOURCE, modBridgeTraderHelper.ERR_COULD_NOT_COMPLETE_REQUEST)
            End If
        End Try

        If Not objAsyncContainer.RequestException Is Nothing Then
            ' A 404 is logged and recorded but not raised, so the call goes on and returns
            ' whatever body was collected.
            If objAsyncContainer.StatusCode = Net.HttpStatusCode.NotFound Then
                btl.RecordException("", objAsyncContainer.RequestException.Message, False)
                btl.LogException("Exception web client request", objAsyncContainer.RequestException, LogLevel.Minimum)
            Else
                btl.LogException("Exception web client request received " & objAsyncContainer.StatusCode.ToString() & ")", objAsyncContainer.RequestException, LogLevel.Minimum)
                btl.RecordException("", objAsyncContainer.RequestException.Message, False)
                Err.Raise(vbObjectError + 10001, modBridgeTraderHelper.ERR_SOURCE, modBridgeTraderHelper.ERR_COULD_NOT_COMPLETE_REQUEST & ": " & objAsyncContainer.RequestException.Message)
            End If
        End If

        ' A body whose trimmed start matches the error prefix is raised as error 10003, even after
        ' the 404 path above.
        If Left(strResponse.Trim(), Len(modBridgeTraderHelper.ERROR_RESPONSE_PREFIX)) = modBridgeTraderHelper.ERROR_RESPONSE_PREFIX Then
            btl.LogMessage("Server returned an error", LogLevel.Minimum, False)
            Err.Raise(vbObjectError + 10003, modBridgeTraderHelper.ERR_SOURCE, modBridgeTraderHelper.ERR_SERVER_ERROR)
        End If

        Return strResponse
    End Function

    ''' <summary>
    ''' Runs when response headers arrive. On success it starts the read loop; on failure it stores
    ''' the exception and ends the wait itself.
    ''' </summary>
    Private Sub GetResponseCallback(ByVal s As IAsyncResult)

        Dim objAsyncContainer = CType(s.AsyncState, RequestState)
        Dim objWebResponse As System.Net.HttpWebResponse
        Dim myResponseStream As Stream

        Try
            objWebResponse = DirectCast(objAsyncContainer.Request.EndGetResponse(s), HttpWebResponse)

            objAsyncContainer.StatusCode = objWebResponse.StatusCode
            myResponseStream = objWebResponse.GetResponseStream()
            objAsyncContainer.ResponseStream = myResponseStream

            myResponseStream.BeginRead(objAsyncContainer.BufferRead, 0, BUFF_SIZE, New AsyncCallback(AddressOf Me.ReadCallback), objAsyncContainer)
        Catch ex As Exception
            objAsyncContainer.RequestException = ex

            ' Gets the HTTP status from a WebException's response. If there is no response, the
            ' inner Catch leaves StatusCode unset.
            If TypeOf (ex) Is WebException Then
                Try
                    Dim webResponse As System.Net.HttpWebResponse = CType(CType(ex, WebException).Response, HttpWebResponse)

                    objAsyncContainer.StatusCode = webResponse.StatusCode
                Catch exc As Exception
                End Try
            End If

            objAsyncContainer.IsComplete = True
        End Try
    End Sub

    ''' <summary>
    ''' Called once per completed read. It decodes only the bytes actually read, appends them and
    ''' chains the next read into the same buffer, so one read is outstanding at a time.
    ''' </summary>
    Private Sub ReadCallback(ByVal s As IAsyncResult)
        Dim objAsyncContainer = CType(s.AsyncState, RequestState)
        Try
            Dim myResponseStream As Stream = objAsyncContainer.ResponseStream
            Dim iNoOfBytes As Integer = myResponseStream.EndRead(s)
            If iNoOfBytes > 0 Then
                ' A VB array bound, so this holds BUFF_SIZE + 1 characters.
                Dim objRead = New [Char](BUFF_SIZE) {}
                Dim iNoOfChars As Integer = objAsyncContainer.StreamDecode.GetChars(objAsyncContainer.BufferRead, 0, iNoOfBytes, objRead, 0)
                Dim foo As New [String](objRead, 0, iNoOfChars)
                objAsyncContainer.RequestData.Append(foo)

                myResponseStream.BeginRead(objAsyncContainer.BufferRead, 0, BUFF_SIZE, New AsyncCallback(AddressOf Me.ReadCallback), objAsyncContainer)
            Else
                ' A zero-byte read means end of stream: completion is signalled and the stream
                ' closed.
                objAsyncContainer.IsComplete = True
                myResponseStream.Close()
            End If
        Catch ex As Exception
            ' Any failure during reading ends the wait with the exception recorded, which
            ' GetWebPage raises unless the status was 404.
            objAsyncContainer.RequestException = ex
            objAsyncContainer.IsComplete = True
        End Try
    End Sub

    Private Sub LoadUserPreferences(ByVal strUserPref As String)
        ' A fresh document is assigned before parsing, so if LoadXml throws, objXMLDoc is left
        ' empty rather than holding the previous preferences.
        objXMLDoc = New XmlDocument()
        If Len(strUserPref) = 0 Then
            ' An empty argument falls back to the connector's TabPrivs text.
            strUserPref = m_BTConnector.TabPrivs()
        End If
        objXMLDoc.LoadXml(strUserPref)
    End Sub

End Class
