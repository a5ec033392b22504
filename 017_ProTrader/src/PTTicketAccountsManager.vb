' Connects an order ticket's account selector (office and person lists held in the ticket view
' model) to the ticket form, and configures it by operation type and current user. The constructor
' subscribes to the selector's office and person selection events. An office change rebuilds the
' person list for that office and then raises AccountPanelUpdated. A person change raises
' AccountPanelUpdated directly. Initialize runs the base setup with the application object and
' then applies the ticket rules. For Kill and Fire operations, the office list is hidden, the
' person is entered as text and fixed to the open position's account, and office-listing refreshes
' are ignored.
Option Explicit On
Option Infer On


Imports ProTrader.Base
Imports Models
Imports PTStrings
Imports Models.Events
Imports Models.Control.AccountPanel
Imports PTPresentation.ViewModels
Imports PTPresentation.Logic
Imports PTPresentation.Constants


Imports ProTrader.Strings
Imports System.Windows.Forms
Imports ProTrader.Data

Partial Public Class PTTicketAccountsManager : Inherits Utilities.PTAccountsManagerBase(Of PTListItem(Of String))

#Region "Fields"

    Private tktViewModel As TicketViewModel
    Protected formOrderTicketView As Forms.PTFormOrderTicketView

#End Region

#Region "Events"

    Public Event AccountPanelUpdated As EventHandler

#End Region

    Public Sub New(ByVal viewModel As TicketViewModel, ByVal form As Forms.PTFormOrderTicketView)
        MyBase.New(viewModel.AccountsSelector, form)
        tktViewModel = viewModel
        formOrderTicketView = form
        AddHandler viewModel.AccountsSelector.OfficeSelectionChanged, AddressOf OnOfficeSelectionChanged
        AddHandler viewModel.AccountsSelector.PersonNumberSelectionChanged, AddressOf OnPersonNumberSelectionChanged
    End Sub

#Region "Execution Methods"

    ''' <summary>
    ''' Person items carry the customer string as both their text and their value, so GetPersonValue
    ''' returns the same string the item was built from.
    ''' </summary>
    Protected Overrides Function GetPersonObject(cust As String) As PTListItem(Of String)
        Return New PTListItem(Of String)(cust, cust)
    End Function

    Protected Overrides Function GetPersonValue(personObj As PTListItem(Of String)) As String
        ' A missing person item yields Nothing rather than throwing.
        Return personObj?.value
    End Function

    ''' <summary>
    ''' Kill and Fire tickets act on an existing position whose account is fixed in Initialize, so
    ''' the base office-listing handling is not run for them.
    ''' </summary>
    Protected Overrides Sub OnOfficeListingUpdated()
        If formOrderTicketView.OperationType <> PTOrderOperationType.Kill AndAlso
           formOrderTicketView.OperationType <> PTOrderOperationType.Fire Then
            MyBase.OnOfficeListingUpdated()
        End If
    End Sub

    Public Overloads Sub Initialize()
        MyBase.Initialize(Main.Main.ptApplication)

        Enabled = tktViewModel.IsProductComboBoxEnabled
        ' The office list shows only for operations other than Kill and Fire, and only to users
        ' who are neither office nor office-employee users. For example, an office employee
        ' opening a new order sees no office list.
        OfficeIsVisible = formOrderTicketView.OperationType <> PTOrderOperationType.Kill And formOrderTicketView.OperationType <> PTOrderOperationType.Fire And _
                          Not PTUser.currentUser.isOffice And Not PTUser.currentUser.isOfficeEmployee
        PersonIsTextBox = formOrderTicketView.OperationType = PTOrderOperationType.Kill Or formOrderTicketView.OperationType = PTOrderOperationType.Fire
        ShowAllPersonItemForUnselectedOffice = False
        ' Kill and Fire are checked first, so even a customer user gets the position's account.
        ' For any other user and operation, SelectedPerson is left as the base set it.
        If (formOrderTicketView.OperationType = PTOrderOperationType.Kill) Or (formOrderTicketView.OperationType = PTOrderOperationType.Fire) Then
            SelectedPerson = formOrderTicketView.OpenPosition.AccountNumber
        ElseIf PTUser.currentUser.isCustomer Then
            SelectedPerson = PTUser.currentUser.ID
        End If

    End Sub

#End Region

#Region "Execution Properties"

    Public Property Enabled As Boolean
        Get
            Return tktViewModel.AccountsSelector.IsControlEnabled
        End Get
        Set(value As Boolean)
            tktViewModel.AccountsSelector.IsControlEnabled = value
        End Set
    End Property

#End Region

#Region "Event Handlers"

    Private Sub OnOfficeSelectionChanged(sender As Object, e As EventArgs)
        ' When the office selection is cleared to Nothing, the person list is not rebuilt and no
        ' update event is raised.
        If tktViewModel.AccountsSelector.OfficeSelected IsNot Nothing Then
            UpdatePersons(SelectedOffice)
            RaiseEvent AccountPanelUpdated(Me, New EventArgs)
        End If
    End Sub

    Private Sub OnPersonNumberSelectionChanged(sender As Object, e As EventArgs)
        RaiseEvent AccountPanelUpdated(Me, New EventArgs)
    End Sub

    Private Sub OnCommissionValueChanged(sender As Object, e As EventArgs)
        RaiseEvent AccountPanelUpdated(Me, New EventArgs)
    End Sub

    Private Sub OnCommissionOverrideCheckBoxStateChanged(sender As Object, e As EventArgs)
        RaiseEvent AccountPanelUpdated(Me, New EventArgs)
    End Sub

#End Region

End Class
