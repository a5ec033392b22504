' Shows a chart-quote disclaimer that the user must accept before picking a chart type. On load
' both choice buttons are disabled, and the premium button is shown only when the application
' reports premium chart access. Ticking the agree box enables the buttons. A choice button stores
' the chosen type, which is read through SelectedChartType, and closes with DialogResult.Yes;
' disagreeing closes with No. The text is rebuilt from localized strings on load and whenever the
' workspace raises a language update.
Namespace Forms
Public Class PTFormChartQuoteDisclaimer

    Public Enum ChartType
        Standard
        Premium
    End Enum

    ''' <summary>
    ''' Defaults to Standard, so a caller reading SelectedChartType after a No result still gets
    ''' Standard.
    ''' </summary>
    Private m_chartType As ChartType = ChartType.Standard

    Public ReadOnly Property SelectedChartType() As ChartType
        Get
            Return m_chartType
        End Get
    End Property

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Subscribes only when a workspace exists; without one, the text is set only once, on
        ' load.
        If ProTrader.Main.Main.workspace Is Nothing = False Then AddHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage

    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.chart.quotes.disclaimer")
        End Get
    End Property

    Protected Overrides Sub OnLoadCore()
        ' Both stay disabled until chkAgree is ticked, because its CheckedChanged handler is the
        ' only place that enables them.
        ButtonStandard.Enabled = False
        ButtonPremium.Enabled = False
        'only show the premium chart options if the user has access.
        If ProTrader.Main.Main.ptApplication.CanViewPremiumCharts() Then
            ButtonPremium.Visible = True
        Else
            ButtonPremium.Visible = False
        End If
        RichTextBox.Multiline = True
        RichTextBox.ReadOnly = True
        SetLanguage() 'make sure have language.

        ' SetLanguage leaves the title selected, so the selection is cleared before focusing to
        ' avoid showing it highlighted.
        RichTextBox.SelectionLength = 0
        RichTextBox.Focus()
    End Sub

    Public Overrides Sub UpdateLanguage()
        Me.SetLanguage()
        ' The form's own text is refreshed before the base class update runs.
        MyBase.UpdateLanguage()

    End Sub

    Private Sub SetLanguage()
        chkAgree.Text = mStrings.GetValue("button.agree")
        ButtonDisagree.Text = mStrings.GetValue("button.disagree")
        ButtonStandard.Text = mStrings.GetValue("button.charts.standard")
        ButtonPremium.Text = mStrings.GetValue("button.charts.premium")
        ' Indices 0 to 8 are filled with the title, then four paragraphs, each after a blank line.
        ' Paragraphs 1, 2 and 4 receive the site name as a parameter.
        Dim textValue() As String = New String(9) {}
        Dim parms() As Object = {ProTrader.Main.Main.ptApplication.siteName()}
        textValue(0) = Me.Text
        textValue(1) = ""
        textValue(2) = mStrings.GetValueWithParms("paragraph.chart.quote.disclaimer.1", parms)
        textValue(3) = ""
        textValue(4) = mStrings.GetValueWithParms("paragraph.chart.quote.disclaimer.2", parms)
        textValue(5) = ""
        textValue(6) = mStrings.GetValue("paragraph.chart.quote.disclaimer.3")
        textValue(7) = ""
        textValue(8) = mStrings.GetValueWithParms("paragraph.chart.quote.disclaimer.4", parms)
        RichTextBox.Lines = textValue
        With RichTextBox
            .SelectionStart = 0
            .SelectionLength = Me.Text.Length
            .SelectionFont = New Font("arial", 12, FontStyle.Bold)
        End With
    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        ' Set after the base styling so the dialog ends up with no minimize or maximize box.
        Me.MinimizeBox = False
        Me.MaximizeBox = False
    End Sub

    Private Sub chkAgree_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAgree.CheckedChanged
        ' The buttons follow the box, so unticking it disables them again. A hidden premium button
        ' stays hidden even when enabled.
        ButtonStandard.Enabled = chkAgree.Checked
        ButtonPremium.Enabled = chkAgree.Checked
    End Sub

    Private Sub ButtonStandard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonStandard.Click
        m_chartType = ChartType.Standard
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub ButtonPremium_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonPremium.Click
        m_chartType = ChartType.Premium
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub ButtonDisagree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDisagree.Click
        Me.DialogResult = Windows.Forms.DialogResult.No
        Me.Close()
    End Sub

End Class
End Namespace
