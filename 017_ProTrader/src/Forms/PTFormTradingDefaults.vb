' Dialog for viewing and editing the current user's trading defaults: order size, stop-limit gap,
' whether buy and sell buttons are enabled, and how orders are placed. On load it fetches the
' user's account record from the configuration into mCurrentAcc and fills the controls from it. OK
' validates both text boxes, writes the values back into that same record and closes with
' DialogResult OK; Cancel closes without writing anything. Captions come from mStrings and are
' refreshed whenever the workspace raises its language update event.
Namespace Forms
Public Class PTFormTradingDefaults
    Inherits PTForm
#Region "Initialisation"
    Public Sub New()
        Me.New(False, False)
    End Sub
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        If Not (Main.workspace Is Nothing) Then
            AddHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If
    End Sub
#End Region
#Region "Private Variables"
    ''' <summary>
    ''' This is the object returned by GetAccountInfo, and OK changes it in place rather than
    ''' writing to a copy.
    ''' </summary>
    Private mCurrentAcc As config.PTConfiguration.PTAccountWorkspaces
#End Region
#Region "Control Methods"
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.trading.defaults")
        End Get
    End Property
    Protected Overrides Sub OnLoadCore()
        SetLanguage()
        Me.mFormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog

        mCurrentAcc = Main.config.GetAccountInfo(Base.PTUser.currentUser)
        TextBoxOrderSize.Text = mCurrentAcc.tradingDefaults.orderSize.ToString
        TextBoxStopLimitGap.Text = mCurrentAcc.tradingDefaults.stopLimitGap.ToString
        chkEnableBuyAndSellButtons.Checked = mCurrentAcc.tradingDefaults.buyAndSellEnabled

        ' Each button is checked only when the stored mode matches it. If the mode matches none of
        ' them, no button is checked, and OK then stores ShowTicket through its Else branch.
        InteractiveOrderRadioButton.Checked = (mCurrentAcc.TradingProperties.orderMode = Models.OrderMode.ShowTicket)
        SingleClickOrderRadioButton.Checked = (mCurrentAcc.TradingProperties.orderMode = Models.OrderMode.One_Click)
        DoublickOrderRadioButton.Checked = (mCurrentAcc.TradingProperties.orderMode = Models.OrderMode.Double_Click)


        TextBoxOrderSize.Focus()

    End Sub
    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        ' The form's own captions are set before the base class runs its language update.
        MyBase.UpdateLanguage()
    End Sub
    Private Sub SetLanguage()
        ButtonOK.Text = mStrings.GetValue("button.ok")
        ButtonCancel.Text = mStrings.GetValue("button.cancel")
        LabelOrderSize.Text = mStrings.GetValue("lbl.order.size")
        LabelStopLimitGap.Text = mStrings.GetValue("lbl.stop.limit.gap")
        chkEnableBuyAndSellButtons.Text = mStrings.GetValue("lbl.enable.buy.and.sell.buttons")
        SelectOrderPreferenceGroupBox.Text = mStrings.GetValue("lbl.select.order.preference")
        SingleClickOrderRadioButton.Text = mStrings.GetValue("lbl.single.click.order")
        DoublickOrderRadioButton.Text = mStrings.GetValue("lbl.double.click.order")
        InteractiveOrderRadioButton.Text = mStrings.GetValue("lbl.show.ticket.order")
    End Sub
#End Region
#Region "Control Events"

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Try
            ' The order size must be a non-empty, positive number no larger than QuantityLimit
            ' converted with CInt. Any failure exits before a field is written, so the record is
            ' left untouched.
            If Not ValidateControlText(TextBoxOrderSize, PTForm.PTControlValidation.PT_NUMBER Or _
                PTForm.PTControlValidation.PT_DEZIMAL Or PTForm.PTControlValidation.PT_POSITIVE_NUMBER Or _
                PTForm.PTControlValidation.PT_NOT_EMPTY Or PTForm.PTControlValidation.PT_MAX_VALUE, _
                CInt(Main.ptApplication.QuantityLimit)) Then Exit Sub
            ' PT_NOT_EMPTY is not requested here, so the stop-limit gap is not required to be
            ' filled in.
            If Not ValidateControlText(TextBoxStopLimitGap, PTForm.PTControlValidation.PT_NUMBER Or _
                                       PTForm.PTControlValidation.PT_DEZIMAL Or PTForm.PTControlValidation.PT_POSITIVE_NUMBER) Then Exit Sub

            mCurrentAcc.TradingProperties.orderSize = Utilities.Conversion.StrToInt(TextBoxOrderSize.Text)
            mCurrentAcc.tradingDefaults.stopLimitGap = Utilities.Conversion.StrToInt(TextBoxStopLimitGap.Text)
            mCurrentAcc.tradingDefaults.buyAndSellEnabled = chkEnableBuyAndSellButtons.Checked

            If (SingleClickOrderRadioButton.Checked) Then
                mCurrentAcc.TradingProperties.orderMode = Models.OrderMode.One_Click
            ElseIf (DoublickOrderRadioButton.Checked) Then
                mCurrentAcc.TradingProperties.orderMode = Models.OrderMode.Double_Click
            Else
                mCurrentAcc.TradingProperties.orderMode = Models.OrderMode.ShowTicket
            End If

            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' mCurrentAcc is not touched here, so the values shown in the dialog are simply discarded.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#End Region
End Class
End Namespace
