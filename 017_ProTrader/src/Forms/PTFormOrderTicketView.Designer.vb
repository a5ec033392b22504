Imports ProTrader.Controls

Namespace Forms
Partial Class PTFormOrderTicketView

    Friend WithEvents ElementHost As PTWPFElementHost

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If

            If ticketAccountsManager IsNot Nothing Then
                ticketAccountsManager.Dispose()
            End If

            Select Case mOperation
                Case Models.PTOrderOperationType.pt_close, Models.PTOrderOperationType.pt_change
                    RemoveHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
            End Select
        End If

        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ElementHost = New PTWPFElementHost()
        Me.SuspendLayout()
        '
        'ElementHost
        '
        Me.ElementHost.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ElementHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElementHost.AutoSize = True
        Me.ElementHost.Location = New System.Drawing.Point(0, 0)
        Me.ElementHost.Name = "ElementHost"
        Me.ElementHost.TabIndex = 0
        '
        'PTFormOrderTicketView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(356, 496)
        Me.Controls.Add(Me.ElementHost)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PTFormOrderTicketView"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PTFormOrderView"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
