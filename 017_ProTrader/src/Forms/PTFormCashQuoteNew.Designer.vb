Namespace Forms
Partial Class PTFormCashQuoteNew

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.CashQuoteContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteToolStripMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.AddAlertToolStripMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.ElementHost = New ProTrader.Controls.PTWPFElementHost
        Me.CashQuoteContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'CashQuoteContextMenu
        '
        Me.CashQuoteContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteToolStripMenu, Me.ToolStripSeparator1, Me.AddAlertToolStripMenu})
        Me.CashQuoteContextMenu.Name = "CashQuoteContextMenu"
        Me.CashQuoteContextMenu.Size = New System.Drawing.Size(131, 54)
        '
        'DeleteToolStripMenu
        '
        Me.DeleteToolStripMenu.Name = "DeleteToolStripMenu"
        Me.DeleteToolStripMenu.Size = New System.Drawing.Size(130, 22)
        Me.DeleteToolStripMenu.Text = "&Delete"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(127, 6)
        '
        'AddAlertToolStripMenu
        '
        Me.AddAlertToolStripMenu.Name = "AddAlertToolStripMenu"
        Me.AddAlertToolStripMenu.Size = New System.Drawing.Size(130, 22)
        Me.AddAlertToolStripMenu.Text = "&Add Alert"
        '
        'ElementHost
        '
        Me.ElementHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElementHost.Name = "ElementHost"
        Me.ElementHost.TabIndex = 0
        '
        'PTFormCashQuoteNew
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(527, 343)
        Me.Controls.Add(Me.ElementHost)
        Me.ContextMenuStrip = Me.CashQuoteContextMenu
        Me.Name = "PTFormCashQuoteNew"
        Me.Text = "PTFormCashQuoteNew"
        Me.CashQuoteContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CashQuoteContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DeleteToolStripMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AddAlertToolStripMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ElementHost As ProTrader.Controls.PTWPFElementHost

End Class
End Namespace
