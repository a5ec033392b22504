' Shows a fixed-dialog notice when a price alert's target is reached, plays the configured sound,
' and records in the public result field how the user closed it. The caller must set alert before
' the form loads, because loading builds the label text from it and marks its popup as shown.
' Dismiss removes the alert from the workspace list and Reset only closes. Open shows an edit
' dialog for the same alert and runs the reset path when that dialog closes.
Imports Microsoft.VisualBasic.ControlChars

Namespace Forms
Public Class PTFormAlertNotification

    Inherits PTForm

#Region "Overrides"
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.alert.notification")
        End Get
    End Property

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
    End Sub

#End Region

    ''' <summary>
    ''' Must be assigned before the form loads, since OnLoadCore and UpdateLanguage read it without
    ''' a null check.
    ''' </summary>
    Public alert As ProTrader.Base.PTPriceAlert
    ''' <summary>
    ''' The caller reads this after the form closes. It is set to cancelled at load and changed only
    ''' by the Dismiss and Reset paths.
    ''' </summary>
    Public result As PTAlertNotificationResult
    Public Enum PTAlertNotificationResult
        cancelled
        reset
        dismissed
    End Enum

    Private mWave As Base.PTWaveFile = New Base.PTWaveFile

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sound plays only when the price-alert style enables audio. The file name is reassigned on
    ''' every call, so a changed style setting takes effect at the next notification.
    ''' </summary>
    Private Sub PlayAudio()
        'play audio
        If Main.Main.workspace.styles.priceAlerts.playAudio Then
            mWave.fileName = Main.Main.workspace.styles.priceAlerts.audioFile
            mWave.Play()
        End If

    End Sub

#Region "Initialize Form"

    Protected Overrides Sub OnLoadCore()
        mFormBorderStyle = FormBorderStyle.FixedDialog
        UpdateLanguage()
        ' Closing by any route other than Dismiss or Reset, such as the title bar, leaves this
        ' default in place.
        result = PTAlertNotificationResult.cancelled
        PlayAudio()
        alert.popupShown = True
    End Sub


#End Region

#Region "Update language"
    Public Overrides Sub UpdateLanguage()

        ButtonDismiss.Text = mStrings.GetValue("button.dismiss")
        ButtonOpen.Text = mStrings.GetValue("button.open")
        ButtonReset.Text = mStrings.GetValue("button.reset")

        LabelLine1.Text = mStrings.GetValue("lbl.alert.target.has.been.reached")
        ' Cash alerts produce the product long name, then the buy-at or sell-at text, then the
        ' price. Other alerts insert the formatted strike after the name and use the call or put
        ' wording.
        With LabelLine2
            .Text = alert.productLongName & " "

            If alert.isCash Then
                If alert.isBuy Then
                    .Text &= mStrings.GetValue("lbl.alert.buy.at")
                Else
                    .Text &= mStrings.GetValue("lbl.alert.sell.at")
                End If
                .Text &= " " & Utilities.Format.FormatPrice(alert.price, alert.productShortName, False)
            Else
                .Text &= Utilities.Format.FormatPrice(alert.strike, alert.productShortName, False) & " "
                If alert.isCall Then
                    If alert.isBuy Then
                        .Text &= mStrings.GetValue("lbl.alert.call.buy.at")
                    Else
                        .Text &= mStrings.GetValue("lbl.alert.call.sell.at")
                    End If
                Else
                    If alert.isBuy Then
                        .Text &= mStrings.GetValue("lbl.alert.put.buy.at")
                    Else
                        .Text &= mStrings.GetValue("lbl.alert.put.sell.at")
                    End If
                End If
                .Text &= " " & Utilities.Format.FormatPrice(alert.price, alert.productShortName, False)
            End If
        End With
        MyBase.UpdateLanguage()
    End Sub
#End Region

#Region "Handlers "
    Private Sub ButtonOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOpen.Click
        Try
            Dim F As New PTFormAlert(False, False)
            F.Alert = alert
            ' Whenever the edit dialog closes, this notification closes with result reset, whether
            ' or not the edits were kept.
            AddHandler F.FormClosing, AddressOf OnPriceAlertDialogClosing
            F.ShowNonModalOnTop()
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    Private Sub OnPriceAlertDialogClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Try
            ' The sender and event arguments are not used by the reset handler. Passing ButtonOpen
            ' only satisfies its signature.
            ButtonReset_Click(ButtonOpen, New EventArgs)
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    Private Sub ButtonDismiss_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDismiss.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Removal comes before result is set, so if it throws, the form stays open and result
            ' keeps its earlier value.
            Main.Main.workspace.priceAlerts.Remove(alert)
            result = PTAlertNotificationResult.dismissed
            Me.Close()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ButtonReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonReset.Click
        ' Marshals the call onto the form's own thread when it arrives from another thread, so
        ' Close runs on the UI thread.
        If Me.InvokeRequired Then
            Me.Invoke(New EventHandler(AddressOf ButtonReset_Click), sender, e)
            Return
        End If

        Try
            result = PTAlertNotificationResult.reset
            Me.Close()
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

#End Region

End Class
End Namespace
