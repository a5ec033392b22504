' Lets the user pick a workspace template from two WPF wizard views hosted in WinForms
' ElementHosts: one for general templates, and one for dealer templates that only dealers see. On
' load, each wizard is filled with a display name, an unescaped description, an absolute icon
' path, the window font and the template object itself. Mouse-up on either wizard copies its
' selection into the shared mSelectedTemplate field and enables OK, while double-click copies it
' and runs the OK handler. OK closes with DialogResult.OK only once a template is set, and callers
' read selectedTemplate after the dialog closes.
Imports System.Globalization
Imports ProTrader.Base

Namespace Forms
Public Class PTFormNew

#Region " Mapped Instances "
    ''' <summary>
    ''' Both wizards write to the same mSelectedTemplate, so whichever wizard was clicked last
    ''' decides the result.
    ''' </summary>
    Private WithEvents m_wpfWizardGeneral As New PTPresentation.Views.NewWorkspaceWizard
    Private WithEvents m_wpfWizardDealer As New PTPresentation.Views.NewWorkspaceWizard
    ''' <summary>
    ''' Stays Nothing until a wizard click sets it; Cancel resets it to Nothing.
    ''' </summary>
    Private mSelectedTemplate As workspace.PTWorkspaceTemplate = Nothing
#End Region

#Region " Constructor/ Destructor "
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        Me.InitializeComponent()
        ' Subscribed only when a workspace exists; otherwise texts are set just once, during load.
        If Main.workspace IsNot Nothing Then AddHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
    End Sub
#End Region

#Region " Public Properties "
    ''' <summary>
    ''' Read by the caller after the dialog closes; Nothing after Cancel.
    ''' </summary>
    Public ReadOnly Property selectedTemplate() As workspace.PTWorkspaceTemplate
        Get
            Return mSelectedTemplate
        End Get
    End Property

#End Region

#Region " Private Properties "

    ''' <summary>
    ''' Blank templates are checked first, whatever their name. Reserved names are matched after
    ''' trimming and lowercasing, so " Dealer " becomes "dealer" and maps to
    ''' lbl.template.dealer.titlecase. Other names are returned as originally stored, untrimmed.
    ''' </summary>
    Private Function GetTemplateName(ByVal template As workspace.PTWorkspaceTemplate) As String
        Dim name As String
        If template.isBlank Then
            name = mStrings.GetValue("lbl.template.blank")
        Else
            Dim n As String = template.name.Trim.ToLower(System.Globalization.CultureInfo.InvariantCulture)
            If n.Equals("default", System.StringComparison.InvariantCulture) Then
                name = mStrings.GetValue("lbl.template.default")
            ElseIf n.Equals("dealer_general_summary", System.StringComparison.InvariantCulture) Then
                name = mStrings.GetValue("lbl.template.dealer.general.summary")
            ElseIf n.Equals("dealer", System.StringComparison.InvariantCulture) Then
                name = mStrings.GetValue("lbl.template.dealer.titlecase")
            ElseIf n.Equals("trading", System.StringComparison.InvariantCulture) Then
                name = mStrings.GetValue("label.trading.titlecase")
            Else
                name = template.name
            End If
        End If
        Return name
    End Function

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.new.workspace")
        End Get
    End Property
#End Region

#Region " Overridden Core "

    ''' <summary>
    ''' For non-dealers the dealer tab is removed and the dealer wizard is never hosted or filled.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        SetLanguage()
        If Not PTUser.currentUser.isDealer Then
            TabControlTemplates.TabPages.Remove(TabPageDealer)
        Else
            ElementHostDealer.Dock = DockStyle.Fill
            ElementHostDealer.Child = m_wpfWizardDealer
        End If

        ElementHostGeneral.Dock = DockStyle.Fill
        ElementHostGeneral.Child = m_wpfWizardGeneral

        'General
        For Each t As workspace.PTWorkspaceTemplate In Main.config.workspaceTemplates.general
            Dim icon As String = Main.config.imageFileName(Main.config.generalWorkspaceIcon, False)
            ' Blank templates get the blank icon in place of the general one.
            If t.isBlank Then icon = Main.config.imageFileName(Main.config.blankWorkspaceIcon, False)
            ' Converts the configured file name into an absolute path before it is passed to the
            ' wizard.
            icon = System.IO.Path.GetFullPath(icon)
            ' Regex.Unescape turns escape sequences stored in the description, such as \n, into
            ' real characters.
            m_wpfWizardGeneral.Add( _
                GetTemplateName(t), _
                System.Text.RegularExpressions.Regex.Unescape(t.Description), _
                icon, _
            Main.workspace.styles.window.font.ToFont(), _
            t)
        Next

        'Dealer
        If PTUser.currentUser.isDealer Then
            For Each t As workspace.PTWorkspaceTemplate In Main.config.workspaceTemplates.dealer
                ' Every dealer template uses the same dealer icon, with no blank-template check.
                m_wpfWizardDealer.Add( _
                    GetTemplateName(t), _
                    System.Text.RegularExpressions.Regex.Unescape(t.Description), _
                    System.IO.Path.GetFullPath(Main.config.imageFileName(Main.config.dealerWorkspaceIcon, False)), _
                    Main.workspace.styles.window.font.ToFont(), _
                    t)
            Next

        End If


    End Sub
#End Region

#Region " Language "
    ''' <summary>
    ''' Reapplies this form's texts before the base class refreshes its own.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        MyBase.UpdateLanguage()
    End Sub
    Private Sub SetLanguage()
        ButtonOk.Text = mStrings.GetValue("button.ok")
        ButtonCancel.Text = mStrings.GetValue("button.cancel")

        TabPageDealer.Text = mStrings.GetValue("title.dealer")
        TabPageGeneral.Text = mStrings.GetValue("title.general")
    End Sub
#End Region

#Region " Event Handlers "

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Try
            ' Reached from the OK button and from double-clicks, so both paths share this check.
            If mSelectedTemplate Is Nothing Then
                mMsgBox.ErrorMsg("error.value.is.required")
                ' None keeps the form open after the error message, leaving the user free to pick
                ' a template.
                Me.DialogResult = Windows.Forms.DialogResult.None
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Cleared so selectedTemplate reads Nothing after Cancel.
        mSelectedTemplate = Nothing
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub m_wpfWizardGeneral_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles m_wpfWizardGeneral.MouseDoubleClick
        If m_wpfWizardGeneral.SelectedTemplate IsNot Nothing Then
            mSelectedTemplate = m_wpfWizardGeneral.SelectedTemplate.template
            ' Reusing the OK handler means a double-click is validated and closed the same way as
            ' pressing OK.
            Me.ButtonOk_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' OK is enabled only while the wizard reports a selection; when it has none, the field keeps
    ''' its previous value.
    ''' </summary>
    Private Sub m_wpfWizardGeneral_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles m_wpfWizardGeneral.MouseUp
        If m_wpfWizardGeneral.SelectedTemplate IsNot Nothing Then
            mSelectedTemplate = m_wpfWizardGeneral.SelectedTemplate.template
            Me.ButtonOk.Enabled = True
        Else
            Me.ButtonOk.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the general wizard's mouse-up handling, applied to dealer templates.
    ''' </summary>
    Private Sub m_wpfWizardDealer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles m_wpfWizardDealer.MouseUp
        If m_wpfWizardDealer.SelectedTemplate IsNot Nothing Then
            mSelectedTemplate = m_wpfWizardDealer.SelectedTemplate.template
            Me.ButtonOk.Enabled = True
        Else
            Me.ButtonOk.Enabled = False
        End If
    End Sub

    Private Sub m_wpfWizardDealer_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles m_wpfWizardDealer.MouseDoubleClick
        ' Same double-click path as the general wizard: record the template, then accept through
        ' ButtonOk_Click.
        If m_wpfWizardDealer.SelectedTemplate IsNot Nothing Then
            mSelectedTemplate = m_wpfWizardDealer.SelectedTemplate.template
            Me.ButtonOk_Click(sender, e)
        End If
    End Sub
#End Region

End Class
End Namespace
