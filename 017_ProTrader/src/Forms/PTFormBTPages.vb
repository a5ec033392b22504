' A dockable form that hosts a WebView2 browser and shows either an explicit hyperlink or the URL
' the application returns for tab_id. The constructor starts core initialisation with the
' application's shared environment. The first NavigationStarting finishes setup by hooking
' new-window requests and passing the control to the application. Each popup request opens another
' instance of this form, carrying the link, title, tab id and size, registered with the workspace.
' Navigation start and completion raise PTInternet's before and after events.
Option Strict On
Option Explicit On

Imports ProTrader.Base
Imports ProTrader.Config

Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Forms
Public Class PTFormBTPages

    Private aInt As New PTInternet
    Private mHyperlink As String
    Public Property hyperlink() As String
        Get
            Return mHyperlink
        End Get
        Set(ByVal value As String)
            mHyperlink = value
        End Set
    End Property

    Public tab_id As Integer
    Private m_initializedCoreWebview2 As Boolean = False

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)

        MyBase.New(LoadedByWorkspace, dockableWindow)

        ' This call is required by the Windows Form Designer.

        InitializeComponent()
        ' The task is not awaited; CoreWebView2 is first touched in NavigationStarting, when a
        ' navigation is already under way.
        ptWebBrowser.EnsureCoreWebView2Async(Main.Main.ptApplication.WV2Environment)
    End Sub

#Region "OnLoad"
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return Text
        End Get
    End Property
    ''' <summary>
    ''' A non-empty hyperlink takes priority over tab_id. The browser is set to about:blank before
    ''' the real address is assigned.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        Try
            Me.Cursor = Cursors.WaitCursor
            If String.IsNullOrEmpty(hyperlink) Then
                LoadTab()
            Else
                ClearBrowser()
                PTInternet.RaiseOnBeforeGetURL()
                ' The address goes through GetUniqueURL before becoming a Uri, and a malformed
                ' result throws. The Catch below resets the cursor and shows the error.
                ptWebBrowser.Source = New System.Uri(PTInternet.GetUniqueURL(hyperlink))
            End If

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        End Try

    End Sub
#End Region
#Region "Methods"
#Region "OpenBrowser"
    Private Sub LoadTab()

        Try
            Me.Cursor = Cursors.WaitCursor
            ClearBrowser()
            ptWebBrowser.Source = _
                        New System.Uri(PTInternet.GetUniqueURL( _
                        Main.Main.ptApplication.GetTabURL(tab_id)))

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        End Try

    End Sub
    Private Sub ClearBrowser()
        ptWebBrowser.Source = _
      New System.Uri("about:blank")
    End Sub

#End Region
#End Region

#Region "Events"
    Private Sub ptWebBrowser_NavigationStarting(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationStartingEventArgs) Handles ptWebBrowser.NavigationStarting
        ' The flag makes this setup run once per form. Without it, every navigation would attach
        ' another NewWindowRequested handler and a single popup would open several windows.
        If Not m_initializedCoreWebview2 Then
            AddHandler ptWebBrowser.CoreWebView2.NewWindowRequested, AddressOf ptWebBrowser_NewWindow
            Main.Main.ptApplication.InitializeWebView2(ptWebBrowser)
            m_initializedCoreWebview2 = True
        End If

        ' Only this exact, case-sensitive URI closes the form. The before-URL event is still
        ' raised afterwards.
        If e.Uri.ToString() = "javascript:close_popup_window_helper()" Then
            Me.Close()
        End If
        PTInternet.RaiseOnBeforeGetURL()
    End Sub

    Private Sub ptWebBrowser_NavigationCompleted(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs) Handles ptWebBrowser.NavigationCompleted
        PTInternet.RaiseOnAfterGetURL()
    End Sub

    Private Sub ptWebBrowser_NewWindow(ByVal sender As Object, ByVal e As Microsoft.Web.WebView2.Core.CoreWebView2NewWindowRequestedEventArgs)
        Try
            ' Marking the request handled stops WebView2 opening its own popup, so the link opens
            ' in a new instance of this form.
            e.Handled = True
            Dim windowInstance As PTFormBTPages = New PTFormBTPages(False, True)
            windowInstance.hyperlink = e.Uri
            windowInstance.Text = Me.Text
            windowInstance.tab_id = Me.tab_id
            windowInstance.Width = Me.Width
            windowInstance.Height = Me.Height
            ' The same new id both registers the form with the main group as a
            ' PTWorkspaceWinBTPages entry and displays it, so the two stay paired.
            Dim formID As Guid = Main.Main.workspace.mainGroup.GetNewFormId
            Main.Main.workspace.mainGroup.AddForm(CType(windowInstance, Form), GetType(workspace.PTWorkspaceWinBTPages), formID)
            Main.Main.mainForm.DisplayForm(CType(windowInstance, Form), formID)

        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try

    End Sub

    Private Sub PTFormBTPages_FormClosing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.FormClosing
        Try
            ' Any navigation in progress is halted before the form goes away. A failure here is
            ' only reported and does not cancel the close.
            ptWebBrowser.Stop()
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub
#End Region
End Class
End Namespace
