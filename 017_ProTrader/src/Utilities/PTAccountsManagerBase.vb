' Keeps an office selector and a person selector, either a list or a free-text box, in step with
' the application's account data, working only through an IAccountManagerDataProvider that owns
' the actual controls. Derived classes supply the conversion between the generic person item and
' its string value. The constructor chooses text box or list, Initialize stores the application,
' resets the selection and builds the lists, and making the selector visible subscribes to
' account-info updates, which rebuild the lists on the UI thread and reapply the previous
' selection. Language updates rebuild captions and lists while keeping the selected indices, and
' Save, Load and SetAccount move the selection to and from a PTXmlAccount, marshalling through
' ISynchronizeInvoke when the provider implements it.
Imports BridgeTraderInterfaces
Imports ProTrader.Base
Imports Models
Imports Models.Accounts
Imports ProTrader.Utilities
Imports ProTrader.workspace
Imports System.Windows.Forms
Imports System.ComponentModel

Namespace Utilities
''' <summary>
''' TPerson is the item type held in the person list; derived classes turn items into strings and
''' back through GetPersonValue and GetPersonObject.
''' </summary>
Public MustInherit Class PTAccountsManagerBase(Of TPerson) : Implements IDisposable

    ''' <summary>
    ''' Set only by Initialize; while it is Nothing, office lists are built with just the
    ''' placeholder item and Visible does not subscribe to account-info updates.
    ''' </summary>
    Private mApplication As PTApplication = Nothing

#Region "Language"

    ''' <summary>
    ''' mOfficeText becomes the placeholder item at office index 0, mAllText is the caption of the
    ''' "all persons" item, and mPersonText is written into the person boxes after a person list is
    ''' built.
    ''' </summary>
    Private mPersonText, mOfficeText, mAllText As String
    Protected mPersonToolTipText As String
    Private mOfficeToolTipText As String

    ''' <summary>
    ''' Reads captions for the current person type, pushes tooltips to the provider and rebuilds the
    ''' lists; does nothing while no string table is available.
    ''' </summary>
    Protected Overridable Sub UpdateLanguage()
        If mStrings IsNot Nothing Then
            mOfficeText = mStrings.GetValue("title.office.with.dots")
            mOfficeToolTipText = mStrings.GetValue("ttip.account.selector.office")
            mAllText = mStrings.GetValue("title.all")

            Select Case mPersonType
                Case BridgeTraderInterfaces.BridgeTraderPersonTypes.ptCustomer
                    mPersonText = mStrings.GetValue("title.customer.with.dots")
                    mPersonToolTipText = mStrings.GetValue("ttip.account.selector.customer")
                Case BridgeTraderInterfaces.BridgeTraderPersonTypes.ptAdminEmployee
                    mPersonText = mStrings.GetValue("title.employee.with.dots")
                    mPersonToolTipText = mStrings.GetValue("ttip.account.selector.admin.employee")
                Case BridgeTraderInterfaces.BridgeTraderPersonTypes.ptOfficeEmployee
                    mPersonText = mStrings.GetValue("title.employee.with.dots")
                    mPersonToolTipText = mStrings.GetValue("ttip.account.selector.office.employee")
                Case Else
                    mPersonText = mStrings.GetValue("title.employee.with.dots")
                    mPersonToolTipText = mStrings.GetValue("ttip.account.selector.employee")
            End Select

            mDemoMark = mStrings.GetValue("lbl.demo.account.suffix")

            mDataProvider.OfficeToolTipText = mOfficeToolTipText
            mDataProvider.PersonToolTipText = mPersonToolTipText

            ' In text-box mode there is no list whose selection needs keeping.
            If Not mPersonIsTextBox Then
                ' Indices are saved because UpdateOffices resets the office index to 0; restoring
                ' by index relies on the rebuilt lists keeping the same order, with only captions
                ' changed.
                Dim officeIndex As Integer = mDataProvider.AccountOfficesSelectedIndex
                Dim personIndex As Integer = mDataProvider.PersonsSelectedIndex

                Call UpdateOfficeListing()

                mDataProvider.AccountOfficesSelectedIndex = officeIndex
                mDataProvider.PersonsSelectedIndex = personIndex
            End If
        End If
    End Sub
#End Region

#Region "Execution"
    ''' <summary>
    ''' Read from the global table on each access, so the language in effect at the time of the call
    ''' is used.
    ''' </summary>
    Protected ReadOnly Property mStrings As PTStrings
        Get
            Return Main.Main.Strings
        End Get
    End Property

    ''' <summary>
    ''' True for admin and admin-employee users; such users pick from the full office list, while
    ''' others only get the persons of their own office.
    ''' </summary>
    Protected mHasOffices As Boolean
#End Region

#Region "Public Properties"

    Private mAppendDemoMark As Boolean = True
    Private mDemoMark As String

    Private mPersonIsTextBox As Boolean = False
    Private mPersonType As BridgeTraderInterfaces.BridgeTraderPersonTypes
    Private mAllPersonItemIsIncluded As Boolean = False
    ''' <summary>
    ''' When no real office is selected (office index 0), controls whether the person list still
    ''' holds the single "all" item.
    ''' </summary>
    Private mShowAllPersonItemForUnselectedOffice As Boolean = True

    ''' <summary>
    ''' Every piece of control state is read from and written to this provider; the class itself
    ''' keeps only flags and captions.
    ''' </summary>
    Private ReadOnly mDataProvider As IAccountManagerDataProvider(Of TPerson)
    Private ReadOnly mHostForm As ProTrader.Forms.PTForm

    ''' <summary>
    ''' The person type is set on the field, not the property, so no captions are loaded here; they
    ''' arrive with Initialize or the next language update. A non-office user gets a text box only
    ''' when the provider's person collection exists and is empty; a Nothing collection keeps the
    ''' list.
    ''' </summary>
    Protected Sub New(ByRef dataProvider As IAccountManagerDataProvider(Of TPerson), ByRef hostForm As ProTrader.Forms.PTForm)
        mDataProvider = dataProvider
        mHostForm = hostForm

        mPersonType = BridgeTraderInterfaces.BridgeTraderPersonTypes.ptCustomer

        mDataProvider.PersonComboBoxText = ""
        mDataProvider.PersonTextBoxText = ""
        mDataProvider.IsAccountOfficesComboBoxEditable = False

        'build person/employee list
        mHasOffices = PTUser.currentUser.isAdmin Or PTUser.currentUser.isAdminEmployee

        'if no offices, use textbox, otherwise, use combobox
        If Not mHasOffices Then

            'set sub person selector as a textbox
            If mDataProvider.PersonsCollection IsNot Nothing AndAlso mDataProvider.PersonsCollection.Count = 0 Then
                Me.PersonIsTextBox = True
            End If

        End If

        ' Removed again in Dispose; without that the workspace event would keep this object alive.
        AddHandler Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
    End Sub

    ''' <summary>
    ''' Unhooks the language event and, when Initialize has run, the account-info event; the flag is
    ''' set even when called with disposing False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

                'unhook language
                RemoveHandler Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage

                If mApplication IsNot Nothing Then
                    'unhook account info updates
                    RemoveHandler mApplication.OnAccountInfoUpdate, AddressOf OnOfficeListingUpdated
                End If

            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Admins get the full office list; office users list the persons of their own ID, office
    ''' employees and group users those of their office number. Users who are none of these leave
    ''' the lists as they are.
    ''' </summary>
    Private Sub UpdateOfficeListing()
        If mHasOffices Then
            'show all offices for admin or admin employee
            Call UpdateOffices()
        Else
            If PTUser.currentUser.isOffice Then
                Call UpdatePersons(PTUser.currentUser.ID)
            End If
            If PTUser.currentUser.isOfficeEmployee Or PTUser.currentUser.isGroup Then
                Call UpdatePersons(PTUser.currentUser.officeNumber)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles account-info updates, which may arrive on another thread. It returns when the host
    ''' form has no live handle, because BeginInvoke needs one, and otherwise re-posts itself to the
    ''' UI thread before touching controls.
    ''' </summary>
    Protected Overridable Sub OnOfficeListingUpdated()
        If mHostForm.IsDisposed OrElse mHostForm.Disposing OrElse Not mHostForm.IsHandleCreated Then
            Return
        End If

        If mHostForm.InvokeRequired Then
            If mHostForm.TopLevelControl IsNot Nothing AndAlso mHostForm.TopLevelControl.IsHandleCreated() Then
                ' The top-level control is preferred when it has a handle; the host form is the
                ' fallback.
                mHostForm.TopLevelControl.BeginInvoke(New MethodInvoker(AddressOf OnOfficeListingUpdated))
            Else
                mHostForm.BeginInvoke(New MethodInvoker(AddressOf OnOfficeListingUpdated))
            End If
            Exit Sub
        End If

        ' Captured as strings, not indices, because the rebuild below can change list positions.
        Dim previousOffice As String = SelectedOffice
        Dim previousPerson As String = SelectedPerson

        UpdateOfficeListing()

        ' When nothing was selected there is nothing to restore, and the rebuilt lists keep their
        ' default selection.
        If String.IsNullOrEmpty(previousOffice) AndAlso String.IsNullOrEmpty(previousPerson) Then
            Exit Sub
        End If
        ' Reset selection after account update

        Dim existingOfficeEnabledState As Boolean = OfficeIsEnabled
        Dim existingPersonEnabledState As Boolean = PersonIsEnabled

        ' Lets derived classes act between the rebuild and the reapplied selection; the base
        ' version does nothing.
        OnBeforeSelectionReset()

        If Not String.IsNullOrEmpty(previousOffice) Then
            SelectedOffice = previousOffice
        End If

        If Not String.IsNullOrEmpty(previousPerson) Then
            SelectedPerson = previousPerson
        End If

        If OfficeIsEnabled <> existingOfficeEnabledState Then
            'Keep the enabled state that was set up before the selection reset
            OfficeIsEnabled = existingOfficeEnabledState
        End If

        If PersonIsEnabled <> existingPersonEnabledState Then
            PersonIsEnabled = existingPersonEnabledState
        End If
    End Sub

    ''' <summary>
    ''' Empty by default; called only from OnOfficeListingUpdated.
    ''' </summary>
    Protected Overridable Sub OnBeforeSelectionReset()

    End Sub

    ''' <summary>
    ''' mApplication must be stored before the listing is built, or UpdateOffices and UpdatePersons
    ''' return early. Setting PersonType calls UpdateLanguage, which in list mode rebuilds the
    ''' listing too, so the lists are built twice. Visible is set last so the event hookup sees the
    ''' application; customers hide the selector and get no updates.
    ''' </summary>
    Public Overridable Sub Initialize(ByRef app As PTApplication)
        mApplication = app
        mAppendDemoMark = True
        Me.OfficeIsEnabled = True
        Me.PersonIsEnabled = True
        Me.PersonIsVisible = True
        Me.SelectedOffice = ""
        Me.PersonType = BridgeTraderInterfaces.BridgeTraderPersonTypes.ptCustomer
        Me.SelectedPerson = Nothing
        Me.SelectedValue = Nothing

        Call UpdateOfficeListing()

        Me.Visible = Not PTUser.currentUser.isCustomer
    End Sub

    Public Overridable Property Visible As Boolean
        Get
            Return mDataProvider.Visible
        End Get
        Set(value As Boolean)
            ' The provider is updated even before Initialize; only the event hookup needs
            ' mApplication.
            mDataProvider.Visible = value

            If mApplication Is Nothing Then Exit Property

            If value Then
                'hook up account info updates
                RemoveHandler mApplication.OnAccountInfoUpdate, AddressOf OnOfficeListingUpdated
                AddHandler mApplication.OnAccountInfoUpdate, AddressOf OnOfficeListingUpdated

            Else
                'unhook account info updates
                RemoveHandler mApplication.OnAccountInfoUpdate, AddressOf OnOfficeListingUpdated

            End If
        End Set
    End Property

    Public Property OfficeIsVisible() As Boolean
        Get
            Return mDataProvider.IsAccountOfficeComboBoxVisible
        End Get
        Set(ByVal value As Boolean)
            mDataProvider.IsAccountOfficeComboBoxVisible = value

        End Set
    End Property

    Public Property OfficeIsEnabled() As Boolean
        Get
            Return mDataProvider.IsAccountOfficesComboBoxEnabled
        End Get
        Set(ByVal value As Boolean)
            mDataProvider.IsAccountOfficesComboBoxEnabled = value

        End Set
    End Property

    ''' <summary>
    ''' The local flag decides which of the two person controls the other properties talk to;
    ''' setting it shows one control and hides the other.
    ''' </summary>
    Public Property PersonIsTextBox() As Boolean
        Get
            Return mPersonIsTextBox
        End Get
        Set(ByVal value As Boolean)
            mPersonIsTextBox = value
            mDataProvider.IsPersonComboBoxVisible = Not value
            mDataProvider.IsPersonTextBoxVisible = value

        End Set
    End Property

    Public Property AppendDemoMark() As Boolean
        Get
            Return mAppendDemoMark
        End Get
        Set(ByVal value As Boolean)
            mAppendDemoMark = value
            ' Rebuilds the office list at once so the demo suffix appears or disappears; this also
            ' resets the office selection to the placeholder.
            Call UpdateOffices()

        End Set
    End Property

    Public Property PersonIsVisible() As Boolean
        Get
            If mPersonIsTextBox Then
                Return mDataProvider.IsPersonTextBoxVisible
            Else
                Return mDataProvider.IsPersonComboBoxVisible
            End If
        End Get
        Set(ByVal value As Boolean)
            ' The inactive person control is always hidden whatever value is set.
            If mPersonIsTextBox Then
                mDataProvider.IsPersonTextBoxVisible = value
                mDataProvider.IsPersonComboBoxVisible = False
            Else
                mDataProvider.IsPersonTextBoxVisible = False
                mDataProvider.IsPersonComboBoxVisible = value
            End If

        End Set
    End Property

    Public Property PersonIsEnabled() As Boolean
        Get
            If mPersonIsTextBox Then
                Return mDataProvider.IsPersonTextBoxEnabled
            Else
                Return mDataProvider.IsPersonComboBoxEnabled
            End If
        End Get
        Set(ByVal value As Boolean)
            If mPersonIsTextBox Then
                mDataProvider.IsPersonTextBoxEnabled = value
            Else
                mDataProvider.IsPersonComboBoxEnabled = value
            End If

        End Set
    End Property

    ''' <summary>
    ''' True only for a visible, enabled list that includes the "all" item, when that item (index 0)
    ''' is chosen or when the office is the placeholder and no person is chosen; e.g. office index 0
    ''' and person index -1 gives True.
    ''' </summary>
    Public ReadOnly Property AllPersonsSelected() As Boolean
        Get
            If Not mDataProvider.IsPersonComboBoxVisible Then Return False
            If Not mDataProvider.IsPersonComboBoxEnabled Then Return False
            If PersonIsTextBox Then Return False
            If Not mAllPersonItemIsIncluded Then Return False

            ' Or and And here evaluate both sides, which is harmless because both only read
            ' indices.
            Return mDataProvider.PersonsSelectedIndex = 0 Or (mDataProvider.AccountOfficesSelectedIndex = 0 And mDataProvider.PersonsSelectedIndex = -1)

        End Get
    End Property

    Public Property SelectedPerson() As String
        Get
            ' Order of checks: text-box text first, then typed text when a real office is chosen
            ' but no list item, then "all" mapped to an office number, and last the value of the
            ' selected item.
            If mPersonIsTextBox Then
                Return mDataProvider.PersonTextBoxText
            ElseIf mDataProvider.PersonsSelectedIndex < 0 And mDataProvider.AccountOfficesSelectedIndex > 0 Then
                Return mDataProvider.PersonComboBoxText
            ElseIf AllPersonsSelected Then
                'note: this can be -1 or 0 depending on whether item is added or not

                If Not mDataProvider.IsAccountOfficeComboBoxVisible Then
                    'return office number if office selector is hidden
                    Return PTUser.currentUser.officeNumber
                Else
                    'otherwise, return the selected office number
                    Return SelectedOffice
                End If
            Else
                Return GetPersonValue(mDataProvider.SelectedPerson)
            End If

        End Get
        Set(ByVal value As String)
            If mPersonIsTextBox Then
                mDataProvider.PersonTextBoxText = value

            Else
                ' Matching is done on GetPersonValue, so the value must be in the form the derived
                ' class produces.
                If mDataProvider.PersonsCollection IsNot Nothing Then
                    For Each tmpPerson In mDataProvider.PersonsCollection
                        If GetPersonValue(tmpPerson) = value Then
                            mDataProvider.SelectedPerson = tmpPerson
                            Exit Property
                        End If
                    Next
                End If

                ' An unmatched value is kept as typed text in both boxes; with a real office
                ' selected the getter then returns it through the PersonComboBoxText branch.
                mDataProvider.PersonComboBoxText = value
                mDataProvider.PersonTextBoxText = value

            End If
        End Set
    End Property

    ''' <summary>
    ''' Prefers the person selection, then the office; with both selectors disabled it reads as an
    ''' empty string.
    ''' </summary>
    Public Property SelectedValue As String
        Get
            If PersonIsEnabled Then
                Return SelectedPerson
            ElseIf OfficeIsEnabled Then
                Return SelectedOffice
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            ' When both selectors are enabled the same value is written to both.
            If PersonIsEnabled Then
                SelectedPerson = value
            End If

            If OfficeIsEnabled Then
                SelectedOffice = value
            End If
        End Set
    End Property

    Public Property PersonType() As BridgeTraderInterfaces.BridgeTraderPersonTypes
        Get
            PersonType = mPersonType

        End Get
        Set(ByVal Value As BridgeTraderInterfaces.BridgeTraderPersonTypes)
            mPersonType = Value
            ' Changing the person type reloads captions and tooltips and, in list mode, rebuilds
            ' the lists.
            Call UpdateLanguage()

        End Set
    End Property

    Public Property AllPersonItemIsIncluded() As Boolean
        Get
            Return mAllPersonItemIsIncluded
        End Get
        Set(ByVal Value As Boolean)
            mAllPersonItemIsIncluded = Value

            ' The "all" item is added during listing, so the lists are rebuilt to reflect the
            ' change.
            Call UpdateOfficeListing()

        End Set
    End Property

    Public Property ShowAllPersonItemForUnselectedOffice() As Boolean
        Get
            ShowAllPersonItemForUnselectedOffice = mShowAllPersonItemForUnselectedOffice

        End Get
        Set(ByVal Value As Boolean)
            mShowAllPersonItemForUnselectedOffice = Value

            Call UpdateOfficeListing()

        End Set
    End Property

    ''' <summary>
    ''' Index 0 is the placeholder, so only index 1 and above is a real office. Below that, unless
    ''' the provider says to ignore the person text, typed person text with no list item wins, then
    ''' "*" for all persons, then the office box text.
    ''' </summary>
    Public Property SelectedOffice() As String
        Get

            If mDataProvider.AccountOfficesSelectedIndex >= 1 Then
                Return mDataProvider.OfficeSelected.value

            ElseIf Not mDataProvider.IgnorePersonComboText Then
                If mDataProvider.PersonsSelectedIndex = -1 And Not String.IsNullOrEmpty(mDataProvider.PersonComboBoxText) Then
                    'if migrated
                    Return mDataProvider.PersonComboBoxText

                ElseIf AllPersonsSelected Then
                    Return "*"
                Else
                    Return mDataProvider.AccountOfficeComboBoxText
                End If

            Else
                Return String.Empty

            End If

        End Get
        Set(ByVal Value As String)
            Dim invalidSelection As Boolean = False

            Try
                ' An empty value (Nothing compares equal to "" here) selects the placeholder when
                ' the office list has items; with no items it is treated as an invalid selection.
                If Value = "" Then
                    If mDataProvider.AccountOfficesCollection IsNot Nothing AndAlso mDataProvider.AccountOfficesCollection.Count > 0 Then
                        mDataProvider.AccountOfficesSelectedIndex = 0
                        Exit Try
                    End If

                    invalidSelection = True

                Else
                    ' Matching is by the item's value; when the collection is Nothing and the
                    ' value is not empty, nothing is changed and no text is written.
                    If mDataProvider.AccountOfficesCollection IsNot Nothing Then
                        For Each tmpItem In mDataProvider.AccountOfficesCollection
                            If tmpItem.value = Value Then

                                mDataProvider.OfficeSelected = tmpItem
                                Exit Try
                            End If
                        Next

                        invalidSelection = True
                    End If

                End If

            Finally
                ' An unmatched value is shown as text in the office box, which is made editable
                ' first if the box is disabled so the text can be displayed.
                If invalidSelection Then
                    If Not mDataProvider.IsAccountOfficesComboBoxEnabled Then
                        mDataProvider.IsAccountOfficesComboBoxEditable = True
                    End If
                    mDataProvider.AccountOfficeComboBoxText = Value

                End If

                ' Editable mode is dropped whenever the box is enabled, so typed text only
                ' persists on a disabled office box.
                If mDataProvider.IsAccountOfficesComboBoxEditable And mDataProvider.IsAccountOfficesComboBoxEnabled Then
                    mDataProvider.IsAccountOfficesComboBoxEditable = False
                End If
            End Try

        End Set
    End Property

    ''' <summary>
    ''' Builds the office list with the placeholder first and then one item per account, showing its
    ''' person number plus the demo suffix for demo accounts when enabled; e.g. accounts 101 (demo)
    ''' and 102 give the placeholder, "101 " followed by the suffix, and "102".
    ''' </summary>
    Private Sub UpdateOffices()
        Dim officeList As New List(Of PTAccountListItem) From {
            New PTAccountListItem(Me.mOfficeText, Me.mOfficeText)
        }

        Dim acctDisp As String
        Try
            ' Exit Sub still runs the Finally block, so the provider always receives a list, at
            ' least the placeholder, and the office selection is reset to index 0.
            If mApplication Is Nothing Then Exit Sub

            If mApplication.reportsInfo.officeListing Is Nothing Then Exit Sub

            For Each theAccount As BridgeTraderInterfaces.accountInfoStruct In mApplication.reportsInfo.officeListing

                acctDisp = theAccount.PersonNumber.ToString
                If theAccount.IsDemoAccount And mAppendDemoMark Then acctDisp = acctDisp & " " & mDemoMark
                officeList.Add(New PTAccountListItem(theAccount, acctDisp))

            Next

        Finally
            Call mDataProvider.UpdateAccountOfficesCollection(officeList)
            mDataProvider.AccountOfficesSelectedIndex = 0

        End Try

    End Sub

    ''' <summary>
    ''' Fills the person list for an office and sets the text shown in both person boxes.
    ''' </summary>
    Public Sub UpdatePersons(ByVal office As String)
        Dim selectedItem As String = ""

        Try
            Dim personList As New List(Of TPerson)

            ' With the placeholder office selected the office argument is not used; the list holds
            ' only the "all" item when enabled, and its caption becomes the displayed text.
            If mDataProvider.AccountOfficesSelectedIndex = 0 Then
                If mShowAllPersonItemForUnselectedOffice Then
                    'Add the session item
                    personList.Add(GetPersonObject(mAllText))
                    selectedItem = mAllText
                End If

                mDataProvider.UpdatePersonsCollection(personList)
                Exit Try
            End If

            ' Leaving here still runs the Finally block, so both person boxes are cleared.
            If mApplication Is Nothing Then Exit Sub

            If Not String.IsNullOrEmpty(office) And mAllPersonItemIsIncluded Then
                'Add the session item
                personList.Add(GetPersonObject(mAllText))

            End If

            ' Any exception from here is caught and discarded; the boxes are then cleared unless
            ' the list was already pushed to the provider.
            For Each person As String In mApplication.bridgeTrader.CustomerList(office)
                'Add each person
                personList.Add(GetPersonObject(person))

            Next

            Call mDataProvider.UpdatePersonsCollection(personList)
            ' The person caption is displayed as a prompt only after a successful rebuild.
            selectedItem = mPersonText

        Catch ex As Exception

        Finally
            mDataProvider.PersonComboBoxText = selectedItem
            mDataProvider.PersonTextBoxText = selectedItem
        End Try

    End Sub

    ''' <summary>
    ''' Gives the string value of a person item; SelectedPerson compares against it when selecting
    ''' by value.
    ''' </summary>
    Protected MustOverride Function GetPersonValue(personObj As TPerson) As String

    ''' <summary>
    ''' Builds a person item from a string; used for the "all" item and for each entry of the
    ''' customer list.
    ''' </summary>
    Protected MustOverride Function GetPersonObject(cust As String) As TPerson

    ''' <summary>
    ''' Invoke blocks, so xmlAccount is filled when this returns, even from another thread. An "all
    ''' persons" selection is saved as Nothing, which Load turns back into the "all" caption through
    ''' SetAccount.
    ''' </summary>
    Public Sub Save(ByVal xmlAccount As PTXmlAccount)
        If Me.mDataProvider IsNot Nothing AndAlso GetType(ISynchronizeInvoke).IsInstanceOfType(Me.mDataProvider) Then
            Dim synchObj = DirectCast(mDataProvider, ISynchronizeInvoke)

            If synchObj.InvokeRequired Then
                ' Invoke blocks until xmlAccount is filled on the provider's thread when called
                ' off that thread.
                synchObj.Invoke(New Action(Of PTXmlAccount)(AddressOf Me.Save), New Object() {xmlAccount})
                Exit Sub
            End If
        End If


        xmlAccount.selectedOffice = Me.SelectedOffice

        If AllPersonsSelected Then
            xmlAccount.selectedPerson = Nothing
        Else
            xmlAccount.selectedPerson = Me.SelectedPerson
        End If
    End Sub

    Public Sub Load(ByVal xmlAccount As PTXmlAccount)
        Call SetAccount(xmlAccount.selectedOffice, xmlAccount.selectedPerson)
    End Sub

    ''' <summary>
    ''' The office is looked up from the person; for an unknown person the ?. yields Nothing, which
    ''' SelectedOffice treats like an empty value and so selects the placeholder office.
    ''' </summary>
    Public Sub SetAccount(personNumber As String)
        Dim officeNumber As String

        officeNumber = mApplication.bridgeTrader.GetPerson(personNumber)?.OfficeNumber
        Call SetAccount(officeNumber, personNumber)
    End Sub

    ''' <summary>
    ''' Unlike Save, this uses BeginInvoke, so off the provider's thread it returns before the
    ''' selection is applied.
    ''' </summary>
    Private Sub SetAccount(officeNumber As String, personNumber As String)
        If Me.mDataProvider IsNot Nothing AndAlso GetType(ISynchronizeInvoke).IsInstanceOfType(Me.mDataProvider) Then
            Dim synchObj As ISynchronizeInvoke = DirectCast(Me.mDataProvider, ISynchronizeInvoke)

            If synchObj.InvokeRequired Then
                synchObj.BeginInvoke(New Action(Of String, String)(AddressOf Me.SetAccount), New Object() {officeNumber, personNumber})
                Exit Sub
            End If
        End If

        ' The office is set before the person; a Nothing person is replaced by the "all" caption.
        Me.SelectedOffice = officeNumber

        If personNumber Is Nothing Then
            Me.SelectedPerson = mAllText
        Else
            Me.SelectedPerson = personNumber
        End If

    End Sub

#End Region

#Region "Disposal Support"

    ''' <summary>
    ''' Makes repeated Dispose calls do nothing after the first.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

#End Region

End Class
End Namespace
