' Three classes live here. PTUpdateRoute sends a routing update to the server and wraps the reply
' in an XML element. PTInternet fetches a URL as text: it starts an asynchronous HttpWebRequest
' and then blocks the caller until its callbacks finish. RespCallback starts the first read, and
' each ReadCallBack appends decoded text and starts the next read. All of these share one
' RequestState, which the caller's wait loop polls. Shared events are raised before and after each
' fetch. PTMouseHook turns mouse hook messages into flags showing which mouse button is held, and
' at most one flag is true at a time.
Imports System.Text
Imports System.IO
Imports System.Net
Imports System.Threading
Imports Models.Application
Imports ProTrader.Main
Imports System.Runtime.CompilerServices

Namespace Base
Public Class PTUpdateRoute
    Inherits PTServerPoller
    'dealer routing SQ

    Public Sub New(ByVal app As PTApplication)
        MyBase.New(app)
    End Sub

    ''' <summary>
    ''' Builds the servlet URL from the session id, lp_id and dealer_enabled and fetches it with
    ''' ignoreException True. A failure therefore never throws. A timeout or early exception gives
    ''' an empty "&lt;PTXmlUpdateRoute&gt;&lt;/PTXmlUpdateRoute&gt;", and an error during reading
    ''' keeps whatever text had arrived.
    ''' </summary>
    Public Overloads Function GetQueryString(ByVal lpID As Integer, ByVal dealer_enabled As Integer) As String
        Dim urlInternet As PTInternet = New PTInternet()
        Dim urlQuote As String = mApplication.ApplicationURL & "/servlets/ProTraderUpdateRoute?sessID=" & mApplication.SessionID.ToString & "&lp_id=" & lpID.ToString & "&dealer_enabled=" & dealer_enabled.ToString()
        Return ("<PTXmlUpdateRoute>" & urlInternet.GetURLAsString(urlQuote, mTimeOutInSec, True) & "</PTXmlUpdateRoute>")
    End Function

    ''' <summary>
    ''' Sends the update through GetQueryString and returns Nothing; the reply string is not parsed.
    ''' </summary>
    Protected Overloads Function GetQueryResults(ByVal lpID As Integer, ByVal active As Integer) As ArrayList
        Dim mResult As String
        mResult = GetQueryString(lpID, active)
        Return Nothing
    End Function

    Protected Overrides Sub DoQueryAndRaiseEvent()
    End Sub

End Class

Public Class PTInternet
    ' Events
    Public Shared Event OnBeforeGetURL()

    Public Shared Event OnAfterGetURL()

    Public Shared Event OnInvalidCertificate()
    ' Nested Types
    Private Class RequestState
        ' Fields
        Public BufferRead As Byte() = New Byte(BUFFER_SIZE) {}
        ''' <summary>
        ''' Set by RespCallback or ReadCallBack when they fail. GetURLAsString reads it after the
        ''' wait loop and rethrows it when ignoreException is False.
        ''' </summary>
        Public Ex As Exception = Nothing
        ''' <summary>
        ''' Set by the callbacks on a thread pool thread when the stream ends or fails. The caller's
        ''' wait loop reads it to know when to stop.
        ''' </summary>
        Public isComplete As Boolean = False
        Public Request As HttpWebRequest
        ''' <summary>
        ''' Collects the decoded response text. Its Length also tells the wait loop that data is
        ''' still arriving.
        ''' </summary>
        Public RequestData As StringBuilder = New StringBuilder("")
        Public ResponseStream As Stream


        'Stream decode for async reading bytes
        Public StreamDecode As Decoder = System.Text.Encoding.UTF8.GetDecoder()
        ''' <summary>
        ''' Holds the servlet name taken from the URL, so error logs can say which request failed.
        ''' </summary>
        Public URLForLog As String = ""
    End Class

    Private mAborted As Boolean

    Enum PTTraffic
        none
        downloading
        uploading
        uploadingDownloading
    End Enum

    ' Fields
    Private Const BUFFER_SIZE As Integer = 1024

    ' Methods
    Public Function GetURLAsString(ByVal strURL As String, ByVal timeOutInSec As Integer, ByVal ignoreException As Boolean) As String
        Dim returnString As String = ""
        Dim dateTime1 As DateTime
        Dim dateTime2 As DateTime

        Dim str As String = ""
        Dim exp As Exception = Nothing

        Try
            ' Start time for the elapsed milliseconds written to the log.
            dateTime1 = Main.ptApplication.GetServerTime()
            str = "[URL] "
            ' Takes the servlet name: for "host/servlets/ProTraderUpdateRoute?sessID=1", adding 10
            ' skips "/servlets/" and the length runs up to "?", giving "ProTraderUpdateRoute".
            ' With no "?" the Substring length is negative, so it throws and the general catch
            ' returns "".
            If strURL.IndexOf("/servlets") > 1 Then
                str += strURL.Substring(strURL.IndexOf("/servlets") + 10, strURL.IndexOf("?") - (strURL.IndexOf("/servlets") + 10))
            Else
                str += "?parse?"
            End If

            RaiseOnBeforeGetURL()
            ' Adds a scheme when none is given, so WebRequest.Create accepts a bare "host/path".
            If InStr(strURL, "://") = 0 Then
                strURL = "http://" + strURL
            End If

            Dim indexProtcol As Integer = strURL.IndexOf("https")
            Dim positionSlash As Integer
            If indexProtcol >= 0 Then
                indexProtcol = 8
            Else
                indexProtcol = 7
            End If
            Dim serverURL As String = strURL.Substring(indexProtcol, strURL.Length - indexProtcol)

            positionSlash = serverURL.IndexOf("/")
            If positionSlash > 0 Then
                serverURL = serverURL.Substring(0, positionSlash)
            End If

            ' Appends a changing nocache value so each request has a distinct URL.
            strURL = GetUniqueURL(strURL)
            Dim request As HttpWebRequest = CType(WebRequest.Create(strURL), HttpWebRequest)
            ' On the asynchronous path the request does not enforce Timeout itself; the wait loop
            ' below reads this value as its idle limit. For example, 30 seconds becomes 30000 ms.
            request.Timeout = timeOutInSec * 1000
            mAborted = False
            ' The state object shared with RespCallback and ReadCallBack; both write their results
            ' into it.
            Dim response As New RequestState
            response.Request = request
            response.URLForLog = str
            ' Started outside the caller's synchronization context: Mono posts the request's completion
            ' to it, and a UI thread waiting in the loop below would never run it.
            Dim callerContext As SynchronizationContext = SynchronizationContext.Current
            SynchronizationContext.SetSynchronizationContext(Nothing)
            request.BeginGetResponse(New AsyncCallback(AddressOf RespCallback), response)
            SynchronizationContext.SetSynchronizationContext(callerContext)

            ' Blocks the calling thread, polling every 100 ms, until RespCallback or ReadCallBack
            ' sets isComplete or no data has come for the request's Timeout; then the request is
            ' aborted and fails as a synchronous request's timeout does.
            Dim waitedMs As Integer = 0
            Dim receivedLength As Integer = 0
            While Not response.isComplete
                If response.RequestData.Length <> receivedLength Then
                    receivedLength = response.RequestData.Length
                    waitedMs = 0
                ElseIf waitedMs >= request.Timeout Then
                    request.Abort()
                    ' The WebException catch below turns this into "" without setting exp, so a
                    ' timeout returns "" even when ignoreException is False.
                    Throw New WebException("The operation has timed out", WebExceptionStatus.Timeout)
                End If
                Thread.Sleep(100)
                waitedMs += 100
            End While
            returnString = response.RequestData.ToString()
            ' A failure inside a callback does not throw here. returnString keeps any partial
            ' text, and the exception is only passed on through exp.
            exp = response.Ex
            request = Nothing
            response = Nothing

        Catch ex As System.Net.WebException
            Dim status As System.Net.WebExceptionStatus = ex.Status
            returnString = ""

        Catch ex As Exception
            ' Any other exception is kept so it can be rethrown after logging when ignoreException
            ' is False.
            returnString = ""
            exp = ex
        Finally

            If Not returnString Is Nothing Then
                ' A reply starting with "invalid session", in any letter case, raises the
                ' application's invalid-session event.
                If returnString.Length >= 15 AndAlso returnString.Substring(0, 15).ToLower() = "invalid session" Then
                    Main.ptApplication.RaiseOnInvalidSession()
                End If
            End If

            ' Runs from Finally, even when an exception came before RaiseOnBeforeGetURL, so
            ' handlers can get an After without a Before.
            RaiseOnAfterGetURL()

        End Try

        dateTime2 = Main.ptApplication.GetServerTime()
        ' Produces a log line such as "[URL] ProTraderUpdateRoute (2048b, 153ms)".
        str = str & " (" & Len(returnString) & "b, " & dateTime2.Subtract(dateTime1).TotalMilliseconds & "ms)"
        ApplicationModel.Logger.WriteToLog(str, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.webReq)
        If Not ignoreException And exp IsNot Nothing Then
            Throw New Exception("GetURLAsString() exception", exp)
        Else
            Return returnString
        End If

    End Function

    ''' <summary>
    ''' Runs when the response headers arrive. It ends the response and starts the first read into
    ''' BufferRead. On any failure it records Ex and sets isComplete so the waiting caller stops.
    ''' </summary>
    Public Shared Sub RespCallback(ByVal ar As IAsyncResult)
        Dim requestState As RequestState = Nothing
        Try
            requestState = CType(ar.AsyncState, RequestState)
            Dim response As HttpWebResponse = CType(requestState.Request.EndGetResponse(ar), HttpWebResponse)
            Dim responseStream As Stream = response.GetResponseStream()
            requestState.ResponseStream = responseStream
            responseStream.BeginRead(requestState.BufferRead, 0, BUFFER_SIZE, New AsyncCallback(AddressOf ReadCallBack), requestState)
        Catch e As Exception
            Dim URLstr As String = ""
            If requestState IsNot Nothing Then
                URLstr = requestState.URLForLog
                requestState.isComplete = True
                requestState.Ex = e
                If requestState.ResponseStream IsNot Nothing Then requestState.ResponseStream.Close()
            End If
            ' A response that came with an error status holds its connection until it is closed.
            If TypeOf e Is WebException AndAlso CType(e, WebException).Response IsNot Nothing Then CType(e, WebException).Response.Close()
            ApplicationModel.AppMsgBox.LogErrorMsg("RespCallback (" + URLstr + ")", e)
        End Try
    End Sub

    ''' <summary>
    ''' Each completed read decodes its bytes, appends them and starts the next read. A read of 0
    ''' bytes means the stream has ended. Only one read is outstanding at a time, so appends to
    ''' RequestData never overlap.
    ''' </summary>
    Public Shared Sub ReadCallBack(ByVal asyncResult As IAsyncResult)
        Dim requestState As RequestState = Nothing
        Try
            requestState = CType(asyncResult.AsyncState, RequestState)
            Dim responseStream As Stream = requestState.ResponseStream
            Dim read As Integer = responseStream.EndRead(asyncResult)
            If read > 0 Then
                'Read without data loss
                Dim charBuffer(BUFFER_SIZE) As Char
                ' The decoder keeps an incomplete UTF-8 byte sequence until the next call, so a
                ' character split across two 1024-byte reads is not lost or garbled.
                Dim len As Integer = requestState.StreamDecode.GetChars(requestState.BufferRead, 0, read, charBuffer, 0)
                Dim str As String = New String(charBuffer, 0, len)

                requestState.RequestData.Append(str)
                responseStream.BeginRead(requestState.BufferRead, 0, BUFFER_SIZE, New AsyncCallback(AddressOf ReadCallBack), requestState)
            Else
                ' The flag is set before Close. If Close throws, the catch sets Ex, sets the flag
                ' again and closes the stream again.
                requestState.isComplete = True
                responseStream.Close()
            End If
        Catch e As Exception
            Dim URLstr As String = ""

            If requestState IsNot Nothing Then
                URLstr = requestState.URLForLog
                requestState.Ex = e
                requestState.isComplete = True
                requestState.ResponseStream.Close()
            End If

            ApplicationModel.AppMsgBox.LogErrorMsg("readcallback (" + URLstr + ")", e)

        End Try
    End Sub

    ''' <summary>
    ''' Handler exceptions are swallowed so a failing subscriber cannot abort the fetch.
    ''' </summary>
    Public Shared Sub RaiseOnBeforeGetURL()
        Try
            RaiseEvent OnBeforeGetURL()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Handler exceptions are swallowed; this is raised from the Finally block, where a throw would
    ''' replace the fetch's own outcome.
    ''' </summary>
    Public Shared Sub RaiseOnAfterGetURL()
        Try
            RaiseEvent OnAfterGetURL()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds "?nocache=" when the URL has no query, otherwise "&amp;nocache=", followed by the
    ''' current UTC file time. For example, "a/b?x=1" becomes "a/b?x=1&amp;nocache=…". The ByRef
    ''' argument is not modified.
    ''' </summary>
    Public Shared Function GetUniqueURL(ByRef strURL As String) As String
        If InStr(strURL, "?") = 0 Then
            Return strURL & "?nocache=" & System.DateTime.Now.ToFileTimeUtc.ToString
        Else
            Return strURL & "&nocache=" & System.DateTime.Now.ToFileTimeUtc.ToString
        End If

    End Function

End Class

''' <summary>
''' Tracks which mouse button is held, based on the messages passed to the handler by the WH_MOUSE
''' hook it creates; Dispose disposes that hook.
''' </summary>
Public Class PTMouseHook
    Implements IDisposable

    ''' <summary>
    ''' These are Win32 message codes. Unassigned members count up from the previous value, so
    ''' WM_LBUTTONDOWN is 513 and WM_XBUTTONDOWN is 523.
    ''' </summary>
    Public Enum PTMouseEvents
        WM_NCMOUSEMOVE = 160
        WM_NCLBUTTONDOWN
        WM_NCLBUTTONUP
        WM_NCLBUTTONDBLCLK
        WM_NCRBUTTONDOWN
        WM_NCRBUTTONUP
        WM_NCRBUTTONDBLCLK
        WM_NCMBUTTONDOWN
        WM_NCMBUTTONUP
        WM_NCMBUTTONDBLCLK
        WM_NCXBUTTONDOWN = 171
        WM_NCXBUTTONUP
        WM_NCXBUTTONDBLCLK
        WM_MOUSEFIRST = 512
        WM_MOUSEMOVE = 512
        WM_LBUTTONDOWN
        WM_LBUTTONUP
        WM_LBUTTONDBLCLK
        WM_RBUTTONDOWN
        WM_RBUTTONUP
        WM_RBUTTONDBLCLK
        WM_MBUTTONDOWN
        WM_MBUTTONUP
        WM_MBUTTONDBLCLK
        WM_MOUSEWHEEL
        WM_XBUTTONDOWN
        WM_XBUTTONUP
        WM_XBUTTONDBLCLK
        WM_MOUSELAST_GT_500 = 525
        WM_MOUSELAST_GT_400 = 522
        WM_MOUSELAST_LT_500 = 521
    End Enum

    Private mLeftDown As Boolean
    Private mRightDown As Boolean
    Private mXDown As Boolean
    Private mHook As PTWindowsHook

    Const mLEFT_DOWN As Integer = 1
    Const mLEFT_UP As Integer = 2
    Const mRIGHT_DOWN As Integer = 4
    Const mRIGHT_UP As Integer = 5

    ''' <summary>
    ''' True when any of the three button flags is set.
    ''' </summary>
    Public ReadOnly Property mouseDown() As Boolean
        Get
            Return mLeftDown Or mRightDown Or mXDown
        End Get
    End Property

    Public ReadOnly Property leftDown() As Boolean
        Get
            Return mLeftDown
        End Get
    End Property

    Public ReadOnly Property rightDown() As Boolean
        Get
            Return mRightDown
        End Get
    End Property

    Public ReadOnly Property xDown() As Boolean
        Get
            Return mXDown
        End Get
    End Property

    Public Sub New()
        mHook = New PTWindowsHook(PTWindowsHook.PTHookType.WH_MOUSE)
        AddHandler mHook.OnInvoked, AddressOf PTMouseHook_OnInvoke
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mHook.Dispose()
    End Sub

    ''' <summary>
    ''' Clears all button flags; the handler calls it before setting a new one, which keeps at most
    ''' one flag true.
    ''' </summary>
    Public Sub Reset()
        mLeftDown = False
        mRightDown = False
        mXDown = False
    End Sub

    Private Sub PTMouseHook_OnInvoke(ByVal Type As PTWindowsHook.PTHookType, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr)

        If Type = Base.PTWindowsHook.PTHookType.WH_MOUSE Then

            ' Every down message clears all flags and then sets its own button. Up messages and
            ' the move messages WM_NCMOUSEMOVE and WM_MOUSEFIRST (same value as WM_MOUSEMOVE)
            ' clear everything. For example, a left press (513) followed by a move (512) leaves
            ' leftDown False. Double-clicks, wheel and middle-button messages change nothing.
            Select Case wParam.ToInt32()
                Case PTMouseEvents.WM_LBUTTONDOWN, PTMouseEvents.WM_NCLBUTTONDOWN
                    Reset() :     mLeftDown = True

                Case PTMouseEvents.WM_LBUTTONUP, PTMouseEvents.WM_NCLBUTTONUP
                    Reset()

                Case PTMouseEvents.WM_RBUTTONDOWN, PTMouseEvents.WM_NCRBUTTONDOWN
                    Reset() :     mRightDown = True

                Case PTMouseEvents.WM_RBUTTONUP, PTMouseEvents.WM_NCRBUTTONUP
                    Reset()

                Case PTMouseEvents.WM_XBUTTONDOWN, PTMouseEvents.WM_NCXBUTTONDOWN
                    Reset() :     mXDown = True

                Case PTMouseEvents.WM_XBUTTONUP, PTMouseEvents.WM_NCXBUTTONUP
                    Reset()

                Case PTMouseEvents.WM_NCMOUSEMOVE, PTMouseEvents.WM_MOUSEFIRST
                    Reset()

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Checks left, then right, then X. Since at most one flag is set, this names the held button
    ''' or returns "none".
    ''' </summary>
    Public Overrides Function ToString() As String
        If mLeftDown Then
            Return "left"

        ElseIf mRightDown Then
            Return "right"

        ElseIf mXDown Then
            Return "X"
        Else
            Return "none"
        End If

    End Function

End Class
End Namespace
