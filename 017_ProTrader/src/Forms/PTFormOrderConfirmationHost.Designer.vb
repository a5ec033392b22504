Namespace Forms
Partial Class PTFormOrderConfirmationHost
    Inherits PTForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If Not ProTrader.Main.workspace Is Nothing Then
                RemoveHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents ElementHost As Controls.PTWPFElementHost
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ElementHost = New Controls.PTWPFElementHost
        Me.SuspendLayout()
        '
        'ElementHost
        '
        Me.ElementHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ElementHost.Name = "ElementHost"
        Me.ElementHost.TabIndex = 0
        '
        'PTFormOrderConfirmationHost
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(250, 300)
        Me.Controls.Add(Me.ElementHost)
        Me.Name = "PTFormOrderConfirmationHost"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Order Confirmed"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
