' Shows an order in a WPF OrderView hosted inside the form's ElementHost and closes as a dialog
' with an OK or Cancel result. The constructor hides the form, builds the view and subscribes to
' the workspace's language-update event; the view is attached to the host only in OnLoadCore.
' Because the view exists from construction, Model can be assigned before the form is shown, since
' it reads and writes the view's DataContext directly.
Imports PTPresentation.Views
Imports PTPresentation.ViewModels
Imports PTPresentation.Converters
Imports ProTrader.Utilities
Imports ProTrader.Constants

Namespace Forms
Public Class PTFormOrderView

    Private orderView As OrderView

#Region "Constructors"
    Public Sub New()
        ' Both shorter overloads delegate to the three-argument constructor with LoadedByWorkspace
        ' set to False.
        Me.New(LoadedByWorkspace:=False, dockableWindow:=False)
    End Sub

    Public Sub New(ByVal dockableWindow As Boolean)
        Me.New(LoadedByWorkspace:=False, dockableWindow:=dockableWindow)
    End Sub

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        'to minimize form switching between showing and resolved data is displayed
        Me.Visible = False

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.orderView = New OrderView()

        ' If no workspace exists at construction, no handler is attached and later language
        ' changes will not relabel this form.
        If Not (ProTrader.Main.Main.workspace Is Nothing) Then
            AddHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If

    End Sub
#End Region

#Region "Properties"
    Public Property Model() As OrderViewModel
        Get
            ' DirectCast returns Nothing when no model was set and throws InvalidCastException if
            ' DataContext holds another type.
            Return DirectCast(Me.orderView.DataContext, OrderViewModel)
        End Get
        Set(ByVal value As OrderViewModel)
            Me.orderView.DataContext = value
        End Set
    End Property
#End Region

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.order.view")
        End Get
    End Property

    Public Overrides Sub UpdateLanguage()
        ' Button labels are refreshed before the base class applies its own language update.
        SetLanguage()
        MyBase.UpdateLanguage()
    End Sub

    Private Sub SetLanguage()
        Button1.Text = mStrings.GetValue("button.ok")
        Button2.Text = mStrings.GetValue("button.cancel")
    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Protected Overrides Sub OnLoadCore()
        ' Attaching the view here rather than in the constructor keeps WPF content out of the host
        ' until the form loads.
        ElementHost.Child = orderView
        SetLanguage()

    End Sub

End Class
End Namespace
