Namespace Forms
    Partial Class PTFormTraderChat
        Inherits PTForm

        Friend WithEvents TraderChat1 As PTJabber.TraderChat

        Private components As System.ComponentModel.IContainer

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.TraderChat1 = New PTJabber.TraderChat()
            Me.SuspendLayout()
            ' 
            ' TraderChat1
            ' 
            Me.TraderChat1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TraderChat1.Location = New System.Drawing.Point(0, 0)
            Me.TraderChat1.Name = "TraderChat1"
            Me.TraderChat1.Size = New System.Drawing.Size(437, 394)
            Me.TraderChat1.TabIndex = 0
            ' 
            ' PTFormTraderChat
            ' 
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0F, 13.0F)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(437, 394)
            Me.ControlBox = False
            Me.Controls.Add(Me.TraderChat1)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "PTFormTraderChat"
            Me.Text = "PTFormTraderChat"
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
