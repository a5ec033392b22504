Imports Telerik.WinControls.UI.Docking

Namespace Forms
''' <summary>
''' Edits the title of the selected workspace tab or of a docked window.
''' </summary>
Public Class PTTabTitleEditDialog
    Inherits PTForm

    ''' <summary>
    ''' DefaultTitle uses this value to choose the dialog's title key.
    ''' </summary>
    Public Enum TargetType
        Tab
        Window
    End Enum

    Friend WithEvents TitleLabel As Label
    Friend WithEvents TitleTextBox As TextBox
    Friend WithEvents OkButton As Button
    Friend WithEvents CancelDialogButton As Button
    Private mTarget As TargetType
    ''' <summary>
    ''' Nothing when built with the one-argument constructor. It is exposed read-only through
    ''' ActiveDockWindow, so the caller knows which window the title belongs to.
    ''' </summary>
    Private mActiveDockWindow As DockWindow

    Public Sub New(target As TargetType)
        Me.New(target, Nothing)
    End Sub

    Public Sub New(target As TargetType, activeDockWindow As DockWindow)
        MyBase.New(False, False)
        InitializeComponent()
        mTarget = target
        mActiveDockWindow = activeDockWindow
    End Sub

    Private Sub InitializeComponent()
        TitleLabel = New Label()
        TitleTextBox = New TextBox()
        OkButton = New Button()
        CancelDialogButton = New Button()
        SuspendLayout()
        TitleLabel.AutoSize = True
        TitleLabel.Location = New Point(12, 12)
        TitleTextBox.Location = New Point(12, 32)
        TitleTextBox.Size = New Size(260, 20)
        OkButton.Location = New Point(116, 64)
        OkButton.Size = New Size(75, 23)
        OkButton.DialogResult = DialogResult.OK
        CancelDialogButton.Location = New Point(197, 64)
        CancelDialogButton.Size = New Size(75, 23)
        CancelDialogButton.DialogResult = DialogResult.Cancel
        AcceptButton = OkButton
        CancelButton = CancelDialogButton
        ClientSize = New Size(284, 99)
        Controls.AddRange(New Control() {TitleLabel, TitleTextBox, OkButton, CancelDialogButton})
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "PTTabTitleEditDialog"
        StartPosition = FormStartPosition.CenterParent
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle As String
        Get
            Return mStrings.GetValue(If(mTarget = TargetType.Tab, "title.tab.title.edit.dialog", "title.window.title.edit.dialog"))
        End Get
    End Property

    Public Overrides Sub UpdateLanguage()
        TitleLabel.Text = mStrings.GetValue("lbl.tab.title.edit.form.enter.title")
        OkButton.Text = mStrings.GetValue("button.ok")
        CancelDialogButton.Text = mStrings.GetValue("button.cancel")
        MyBase.UpdateLanguage()
    End Sub

    Protected Overrides Sub OnLoadCore()
        ' The label and button captions are set only on load; a later UpdateLanguage call
        ' refreshes them.
        UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Reads and writes the text box directly: the caller sets the current title before showing the
    ''' dialog and reads the new one after OK.
    ''' </summary>
    Public Property Title As String
        Get
            Return TitleTextBox.Text
        End Get
        Set(value As String)
            TitleTextBox.Text = value
        End Set
    End Property

    Public ReadOnly Property ActiveDockWindow As DockWindow
        Get
            Return mActiveDockWindow
        End Get
    End Property

    Private Sub Button_Click(sender As Object, e As EventArgs) Handles OkButton.Click, CancelDialogButton.Click
        ' Each button's own DialogResult is copied, so one handler serves both. Close then ends
        ' the modal dialog.
        DialogResult = CType(sender, Button).DialogResult
        Close()
    End Sub
End Class
End Namespace
