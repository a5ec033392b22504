' Dialog for choosing a count of price bars with a spinner limited to 1–500. Bars reads and writes
' the spinner value. The OK button returns OK and closes the dialog. Button text is set on load,
' and again whenever the workspace raises a language update.
Imports System.Windows.Forms
Imports Telerik.WinControls.UI
Imports ProTrader.Dialogs
Imports PTPresentation.BaseForms
Namespace Forms
Partial Public Class PTPriceBarEditDialog

    Private Const MinBars As Integer = 1
    Private Const MaxBars As Integer = 500

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        PriceBarNumericUpDown.Maximum = MaxBars
        PriceBarNumericUpDown.Minimum = MinBars


        ' Subscribes only when a workspace exists, so the dialog can still be built without one.
        If Not Main.workspace Is Nothing Then AddHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage

    End Sub

    Protected Overrides ReadOnly Property DefaultTitle As String
        Get
            Return mStrings.GetValue("title.select.bars")
        End Get
    End Property

    Protected Overrides Sub OnLoadCore()
        SetLanguage()
    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        UpdateLanguage()
        MaximizeBox = False
        MinimizeBox = False


    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' DialogResult is set before Close so the code that opened the dialog sees OK.
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub


    Public Property Bars() As Integer
        Get
            Return PriceBarNumericUpDown.Value
        End Get
        Set(ByVal Value As Integer)
            PriceBarNumericUpDown.Value = Value
        End Set
    End Property


    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        ' The dialog's own text is set before the base class refresh runs.
        MyBase.UpdateLanguage()
    End Sub


    Private Sub SetLanguage()
        OkButton.Text = (mStrings.GetValue("button.ok"))

    End Sub


End Class
End Namespace
