' Hosts an office combo, a person combo and a person text box laid over the same slot, and exposes
' them through the account-manager data-provider interface so a PTAccountSelectorManager can fill,
' show, enable and select them. Initialize must run first: it stores the shared tooltip and
' message box and creates the manager with this control and its parent form. The tooltip
' properties, selection handlers and validation all rely on those fields. Changing the office asks
' the manager to reload the persons for that office, and both combos flag the workspace as
' changed. Validateperson and ValidateOffice check the current entries against the lists and
' report errors through the message box.
Imports EvtaTro.Tools.Common.UI.DevEx.Controls
Imports EvtaTro.ProTrader.Model.Interfaces
Imports BridgeTraderInterfaces

Namespace Controls
	''' <summary>
	''' User control that allows to show offices and persons
	''' </summary>
	Partial Public Class PTAccountSelector
		Inherits AccountSelectorControlBase
		Implements Models.Accounts.IAccountManagerDataProvider(Of String)

		''' <summary>
		''' Both fields are set only by Initialize; the tooltip text properties and the validation
		''' error messages depend on them.
		''' </summary>
		Private mToolTip As ToolTip
		Private mMsgBox As IMessageBox

		' data returned when generating the datasource of the cboperson
		' this data is saved in a public variable
		Private mPersonText As String
		Private mOfficeText As String
		Private mPersonTooltipText As String
		Private mOfficeTooltipText As String

		Private mHasOffices As Boolean

		' the demo mark is used when resources for demo is required
		Private mDemoMark As String

		' indicates page is loaded
		Private mLoaded As Boolean = False


        Private mPersonIsTextBox As Boolean = False
        Private mPersonType As BridgeTraderInterfaces.BridgeTraderPersonTypes

        ' option to add an item "all"  in the person list
        Private mAllPersonItemIsIncluded As Boolean = False

		' option to ignore validation for cboperson
		Private mIgnorePersonComboText As Boolean = False

#Region " Initialize Component from a Usercontrol "

        ''' <summary>
        ''' Starts hidden so the control is not shown before OnLoad has sized the combos; OnLoad
        ''' shows it again only outside design mode.
        ''' </summary>
        Public Sub New()
            Me.Visible = False
            'This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' These three overrides hand the base class the concrete office combo, person combo and
        ''' panel it works with.
        ''' </summary>
        Protected Overrides ReadOnly Property OfficeDropDown() As System.Windows.Forms.Control
            Get
                Return Me.cboOffices
            End Get
        End Property

        Protected Overrides ReadOnly Property PersonDropDown() As System.Windows.Forms.Control
            Get
                Return Me.cboPersons
            End Get
        End Property

        Protected Overrides ReadOnly Property Panel() As System.Windows.Forms.Control
            Get
                Return PanelLine
            End Get
        End Property

        ''' <summary>
        ''' Nothing until Initialize runs; Validateperson and ValidateOffice read it without a
        ''' check.
        ''' </summary>
        Private mAccountManager As Utilities.PTAccountSelectorManager
        Public ReadOnly Property AccountManager() As Utilities.PTAccountSelectorManager
            Get
                Return mAccountManager
            End Get
        End Property

        Friend ReadOnly Property ToolTip() As ToolTip
            Get
                Return mToolTip
            End Get
        End Property

#End Region

#Region "Wrappers"

#Region "Wrappers : Members"

        ' Implements
        Private Property ProviderVisible() As Boolean Implements Models.Accounts.IAccountManagerDataProvider(Of String).Visible
            Get
                ' Maps the interface's Visible onto the control's own visibility, so the manager
                ' can hide the whole selector.
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                MyBase.Visible = value
            End Set
        End Property

        Public Property IsAccountOfficeComboBoxVisible() As Boolean Implements Models.Accounts.IAccountManagerDataProvider(Of String).IsAccountOfficeComboBoxVisible
            Get
                Return cboOffices.Visible
            End Get
            Set(ByVal value As Boolean)
                cboOffices.Visible = value
                ' Showing or hiding the office combo changes the free space, so the layout is
                ' recomputed at once.
                SetComboSizes()
            End Set
        End Property

        Public Property IsAccountOfficesComboBoxEnabled() As Boolean Implements Models.Accounts.IAccountManagerDataProvider(Of String).IsAccountOfficesComboBoxEnabled
            Get
                Return cboOffices.Enabled
            End Get

            Set(ByVal value As Boolean)
                Me.cboOffices.Enabled = value
            End Set
        End Property

        ' Implements
        Private Property IsAccountOfficesComboBoxEditable() As Boolean Implements Models.Accounts.IAccountManagerDataProvider(Of String).IsAccountOfficesComboBoxEditable
            Get
                ' DropDown allows typed text that need not be in the list, while DropDownList
                ' limits the entry to listed items; the getter reports True only for DropDown.
                Return Me.cboOffices.DropDownStyle = ComboBoxStyle.DropDown
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    Me.cboOffices.DropDownStyle = ComboBoxStyle.DropDown
                Else
                    Me.cboOffices.DropDownStyle = ComboBoxStyle.DropDownList
                End If
            End Set
        End Property

        ' Implements
        Private Property IsPersonTextBoxVisible() As Boolean Implements Models.Accounts.IAccountManagerDataProvider(Of String).IsPersonTextBoxVisible
            Get
                Return Me.TextBoxPerson.Visible
            End Get
            Set(ByVal value As Boolean)
                Me.TextBoxPerson.Visible = value
            End Set
        End Property

        ' Implements
        Private Property IsPersonComboBoxVisible() As Boolean Implements Models.Accounts.IAccountManagerDataProvider(Of String).IsPersonComboBoxVisible
            Get
                Return Me.cboPersons.Visible
            End Get
            Set(ByVal value As Boolean)
                Me.cboPersons.Visible = value
            End Set
        End Property

        ' Implements
        Private Property IsPersonTextBoxEnabled() As Boolean Implements Models.Accounts.IAccountManagerDataProvider(Of String).IsPersonTextBoxEnabled
            Get
                Return Me.TextBoxPerson.Enabled
            End Get
            Set(ByVal value As Boolean)
                Me.TextBoxPerson.Enabled = value
            End Set
        End Property

        ' Implements
        Private Property IsPersonComboBoxEnabled() As Boolean Implements Models.Accounts.IAccountManagerDataProvider(Of String).IsPersonComboBoxEnabled
            Get
                Return Me.cboPersons.Enabled
            End Get
            Set(ByVal value As Boolean)
                Me.cboPersons.Enabled = value
            End Set
        End Property

        ' Implements
        Private Property AccountOfficesCollection() As IEnumerable(Of Models.PTAccountListItem) Implements Models.Accounts.IAccountManagerDataProvider(Of String).AccountOfficesCollection
            Get
                ' Cast throws InvalidCastException if any item in the combo is not a
                ' PTAccountListItem.
                Return Me.cboOffices.Items.Cast(Of Models.PTAccountListItem)()
            End Get
            Set(ByVal value As IEnumerable(Of Models.PTAccountListItem))
                Models.PTListItem(Of Object).SetControl(Me.cboOffices, value.Cast(Of Models.PTListItem(Of Object))().ToList, -1)
            End Set
        End Property

        ' Implements
        Private Property OfficeSelected() As Models.PTAccountListItem Implements Models.Accounts.IAccountManagerDataProvider(Of String).OfficeSelected
            Get
                Return DirectCast(Me.cboOffices.SelectedItem, Models.PTAccountListItem)
            End Get
            Set(ByVal value As Models.PTAccountListItem)
                ' Matches on the item's value field, not by reference, so a newly built item with
                ' the same value selects the listed one. With no match, FirstOrDefault gives
                ' Nothing and the selection is cleared. The value passed in must not be Nothing
                ' when the list has items.
                Me.cboOffices.SelectedItem = AccountOfficesCollection.Where(Function(o) o.value = value.value).FirstOrDefault()
            End Set
        End Property

        ' Implements
        Private Property AccountOfficesSelectedIndex() As Integer Implements Models.Accounts.IAccountManagerDataProvider(Of String).AccountOfficesSelectedIndex
            Get
                Return Me.cboOffices.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                ' Out-of-range indexes become -1, which clears the selection instead of throwing
                ' ArgumentOutOfRangeException; for example, 5 with three items gives -1.
                If value < 0 OrElse value >= Me.cboOffices.Items.Count Then value = -1
                Me.cboOffices.SelectedIndex = value
            End Set
        End Property

        ' Implements
        Private Property AccountOfficeComboBoxText() As String Implements Models.Accounts.IAccountManagerDataProvider(Of String).AccountOfficeComboBoxText
            Get
                Return Me.cboOffices.Text
            End Get
            Set(ByVal value As String)
                Me.cboOffices.Text = value
            End Set
        End Property

        ' Implements
        Private Property PersonsCollection() As IEnumerable(Of String) Implements Models.Accounts.IAccountManagerDataProvider(Of String).PersonsCollection
            Get
                Return Me.cboPersons.Items.Cast(Of String)()
            End Get
            Set(ByVal value As IEnumerable(Of String))
                ' The list is copied to an array and bound as DataSource, so later changes to the
                ' caller's list do not reach the combo.
                Me.cboPersons.DataSource = value.ToArray
            End Set
        End Property

        ' Implements
        Private Property SelectedPerson() As String Implements Models.Accounts.IAccountManagerDataProvider(Of String).SelectedPerson
            Get
                Return CStr(Me.cboPersons.SelectedItem)
            End Get
            Set(ByVal value As String)
                ' Uses string equality; a name not in the list yields Nothing and clears the
                ' selection.
                Me.cboPersons.SelectedItem = PersonsCollection.Where(Function(p) p = value).FirstOrDefault()
            End Set
        End Property

        ' Implements
        Private Property PersonsSelectedIndex() As Integer Implements Models.Accounts.IAccountManagerDataProvider(Of String).PersonsSelectedIndex
            Get
                Return Me.cboPersons.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                ' Uses the same clamping as for offices: an index outside 0 to Count-1 clears the
                ' selection.
                If value < 0 OrElse value >= Me.cboPersons.Items.Count Then value = -1
                Me.cboPersons.SelectedIndex = value
            End Set
        End Property

        ' Implements
        Private Property PersonComboBoxText() As String Implements Models.Accounts.IAccountManagerDataProvider(Of String).PersonComboBoxText
            Get
                Return Me.cboPersons.Text
            End Get
            Set(ByVal value As String)
                Me.cboPersons.Text = value
            End Set
        End Property

        ' Implements
        Private Property PersonTextBoxText() As String Implements Models.Accounts.IAccountManagerDataProvider(Of String).PersonTextBoxText
            Get
                Return TextBoxPerson.Text
            End Get
            Set(ByVal value As String)
                TextBoxPerson.Text = value
            End Set
        End Property

#End Region

#Region "Wrappers : Implementations"

#Region "Wrappers : Object access"

        Public Property IgnorePersonComboText() As Boolean Implements Models.Accounts.IAccountManagerDataProvider(Of String).IgnorePersonComboText
            Get
                Return mIgnorePersonComboText
            End Get
            Set(ByVal value As Boolean)
                mIgnorePersonComboText = value
            End Set
        End Property

#End Region

#Region "Wrappers : Controls & values access"

        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

            MyBase.OnLoad(e)

            ' The control is hidden while its children are repositioned, and mLoaded stays False
            ' until sizing is done.
            mLoaded = False
            Me.Visible = False

            With cboOffices
                ' Offices can only be picked from the list, while persons may be typed; the text
                ' box starts hidden with the same height and top.
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Dock = DockStyle.None
                .Height = MyBase.Height
                .Top = 0
                .Left = 0
            End With

            With Me.cboPersons
                .DropDownStyle = ComboBoxStyle.DropDown
                .Dock = DockStyle.None
                .Height = MyBase.Height
                .Top = 0
            End With

            With TextBoxPerson
                .Height = MyBase.Height
                .Top = 0
                .Visible = False
            End With

            ' At design time the control stays hidden and unsized. At run time it is sized, marked
            ' loaded and shown, and showing it raises OnVisibleChanged, which sizes it again.
            If Not Me.DesignMode Then
                Me.SetComboSizes()
                mLoaded = True
                Me.Visible = True
            End If

        End Sub

        Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
            MyBase.OnVisibleChanged(e)
            ' Layout is recomputed on every visibility change, including the one made at the end
            ' of OnLoad.
            SetComboSizes()
        End Sub

        Protected Overrides Sub SetComboSizes()
            MyBase.SetComboSizes()
            ' The constructor changes Visible before InitializeComponent, which may reach this
            ' method before the text box exists. Once it exists, the text box is placed exactly
            ' over the person combo, so whichever of the two is shown occupies the same slot.
            If TextBoxPerson IsNot Nothing Then
                With TextBoxPerson
                    .Width = cboPersons.Width
                    .Left = cboPersons.Left
                End With
            End If
        End Sub


        ' Implements
        Private Property OfficeToolTipText() As String Implements Models.Accounts.IAccountManagerDataProvider(Of String).OfficeToolTipText
            Get
                ' mToolTip is Nothing until Initialize, so these tooltip properties can only be
                ' used after that call.
                Return mToolTip.GetToolTip(cboOffices)
            End Get
            Set(ByVal value As String)
                mToolTip.SetToolTip(cboOffices, value)
            End Set
        End Property

        ' Implements
        Private Property PersonToolTipText() As String Implements Models.Accounts.IAccountManagerDataProvider(Of String).PersonToolTipText
            Get
                Return mToolTip.GetToolTip(cboPersons)
            End Get
            Set(ByVal value As String)
                mToolTip.SetToolTip(cboPersons, value)
            End Set
        End Property

#End Region

#End Region

#End Region

        ''' <summary>
        ''' Call this before the selection handlers, tooltip properties or validation are used.
        ''' ParentForm is read here, so the manager gets Nothing as its form when the control is not
        ''' yet on a form or that form is not a PTForm.
        ''' </summary>
        Public Sub Initialize(ByRef app As ProTrader.Base.PTApplication, ByRef tooltip As ToolTip, ByRef msgBox As IMessageBox)
            Me.mToolTip = tooltip
            Me.mMsgBox = msgBox
            mAccountManager = New Utilities.PTAccountSelectorManager(Me, TryCast(Me.ParentForm, ProTrader.Forms.PTForm))
            mAccountManager.Initialize(app)
        End Sub

        ' Implements
        Private Sub UpdateAccountOfficesCollection(ByVal officesList As List(Of Models.PTAccountListItem)) Implements Models.Accounts.IAccountManagerDataProvider(Of String).UpdateAccountOfficesCollection
            ' Assigns through the collection property setters, so the same conversion and binding
            ' apply.
            AccountOfficesCollection = officesList
        End Sub

        ' Implements
        Private Sub UpdatePersonsCollection(ByVal personsList As List(Of String)) Implements Models.Accounts.IAccountManagerDataProvider(Of String).UpdatePersonsCollection
            PersonsCollection = personsList
        End Sub

#Region "control changes"

        Private Sub cboPersons_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPersons.SelectedIndexChanged
	        Try
                ' A cleared selection (-1) is ignored and does not mark the workspace as changed.
                If Me.cboPersons.SelectedIndex < 0 Then Exit Sub
                ProTrader.Main.Main.workspace.changed = True

            Catch ex As Exception

            End Try

        End Sub

		Private Sub cboOffices_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboOffices.SelectedIndexChanged
			Try
                ' Exit Sub inside Try still runs Finally. So unlike the person handler, the
                ' workspace is marked changed even when the office selection is cleared, and also
                ' when reloading persons throws and the exception is swallowed.
                If Me.cboOffices.SelectedIndex < 0 Then Exit Sub
                ' loads the persons list
                mAccountManager.UpdatePersons(mAccountManager.SelectedOffice)
            Catch ex As Exception
            Finally
                ProTrader.Main.Main.workspace.changed = True
            End Try
        End Sub

#End Region
#Region "validation"
        ' returns whether the office/person parameter is valid
		Public Function Validateperson(Optional ByVal mustBeInTheList As Boolean = False) As Boolean
			' validate only when the dropdowns enabled
			' may need to look at the saved text(for account manager) also
			' if person is set to all
            If Not mAccountManager.PersonIsEnabled Then
                ' Validation applies only when the person entry is enabled, as the text box or the
                ' combo box. Otherwise it passes.
                Return True
            ElseIf mAccountManager.AllPersonsSelected Then
                ' With all persons selected there is no single entry to check.
                Return True
            End If

            Dim person As String = mAccountManager.SelectedPerson
            ' Checks run in order: a blank entry is rejected, an entry containing an asterisk
            ' passes, and an entry in the list passes. Anything else fails only if it equals
            ' mPersonText or mustBeInTheList is set. For example, "123" absent from the list
            ' passes with the default argument but fails with mustBeInTheList True.
            If String.IsNullOrEmpty(person) OrElse person.Trim = "" Then
                mMsgBox.ErrorMsg("error.value.is.required")
                Me.cboPersons.Focus()
                Return False
            ElseIf person.IndexOf("*") >= 0 Then
                Return True
            ElseIf cboPersons.Items.IndexOf(person) >= 0 Then
                Return True
            ElseIf mAccountManager.SelectedPerson = mPersonText Or mustBeInTheList Then
                mMsgBox.ErrorMsg("error.invalid.account.number")
                Me.cboPersons.Focus()
                Return False
            End If
            Return True
        End Function

        Public Function ValidateOffice(Optional ByVal mustBeInTheList As Boolean = False) As Boolean

            ' validate only when the dropdowns enabled
            ' may need to look at the saved text(for account manager) also
            If Not Me.cboOffices.Enabled Then
                ' A disabled office combo is not validated.
                Return True
            End If


            ' SelectedOffice must not be Nothing, since Trim is called on it; whitespace-only text
            ' counts as empty.
            Dim office As String = mAccountManager.SelectedOffice.Trim
            If office = "" Then
                mMsgBox.ErrorMsg("error.value.is.required")
                Me.cboOffices.Focus()
                Return False
            ElseIf cboOffices.Items.IndexOf(office) >= 0 Then
                Return True
            ElseIf mAccountManager.SelectedOffice = mOfficeText Or mustBeInTheList Then
                ' Reached when the office is not in the list and either equals mOfficeText
                ' (compared untrimmed) or the caller requires a listed value; otherwise free text
                ' is accepted.
                mMsgBox.ErrorMsg("error.invalid.account.number")
                Me.cboOffices.Focus()
                Return False
            End If
            Return True
        End Function


#End Region

        Private Sub cboPersons_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboPersons.KeyDown
            Try
                ' Any key pressed in the person combo resets the office combo to its first item
                ' when that combo is visible and has items. If this changes the selection,
                ' cboOffices_SelectedIndexChanged reloads the persons.
                If Me.cboOffices.Visible And Me.cboOffices.Items.Count > 0 Then
                    Me.cboOffices.SelectedIndex = 0
                End If
            Catch ex As System.Exception
                ' Errors here are reported through the message box, whereas the selection handlers
                ' swallow theirs.
                mMsgBox.ErrorMsg(ex)
            End Try
        End Sub
    End Class
End Namespace
