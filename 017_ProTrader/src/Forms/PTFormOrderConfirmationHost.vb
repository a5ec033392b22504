' Hosts a WPF order confirmation view inside a PTForm. The constructor builds the view model with
' Nothing and a LotSizerAdapter, binds the view to it, and subscribes UpdateLanguage to the
' workspace's language event when a workspace exists. SetOrderConfirmation passes a confirmation
' into the view model, and OnLoadCore places the view in the element host.
Imports System.Windows.Forms
Imports System.ComponentModel

Imports ProTrader.Controls
Imports Models
Imports PTPresentation.ViewModels
Imports PTPresentation.Views

Namespace Forms
Public Class PTFormOrderConfirmationHost
    Inherits PTForm

    Private view As OrderConfirmationView
    Private viewModel As OrderConfirmationViewModel

    Public Sub New()
        Me.New(False, False)
    End Sub
    Public Sub New(ByVal dockableWindow As Boolean)
        Me.New(False, dockableWindow)
    End Sub
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        Me.Visible = False
        InitializeComponent()

        Dim createdByTemplateLoad As Boolean = Not createdByWorkspaceLoad Or createdByTemplateLoad

        Dim mInstruments As New List(Of Models.Instrument)
        mInstruments.AddRange(Instrument.CashInstrumentList.ToArray)

        ' The confirmation itself is supplied later through SetOrderConfirmation.
        Me.viewModel = New OrderConfirmationViewModel(Nothing, New ProTrader.Utilities.PTPresentationAdapters.LotSizerAdapter)
        Me.view = New OrderConfirmationView
        Me.view.DataContext = Me.viewModel

        ' Without a workspace, this form receives no language updates.
        If Not Main.workspace Is Nothing Then
            AddHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If

    End Sub

    ''' <summary>
    ''' Only touches the view model, so it can be called before or after the form loads.
    ''' </summary>
    Public Sub SetOrderConfirmation(ByVal oc As OrderConfirmation)
        Me.viewModel.OrderConfirmation = oc
    End Sub

    Protected Overrides Sub OnLoadCore()
        Me.ElementHost.Child = Me.view
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.order.confirmed")
        End Get
    End Property

End Class
End Namespace
