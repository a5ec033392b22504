Namespace Forms
    Partial Class PTFormOptionMap
        Inherits PTFormPrices

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Friend WithEvents ElementHost As ProTrader.Controls.PTWPFElementHost

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.ElementHost = New ProTrader.Controls.PTWPFElementHost
            Me.SuspendLayout()
            '
            'ElementHost
            '
            Me.ElementHost.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ElementHost.Location = New System.Drawing.Point(0, 0)
            Me.ElementHost.Name = "ElementHost"
            Me.ElementHost.Size = New System.Drawing.Size(356, 496)
            Me.ElementHost.TabIndex = 0
            '
            'PTFormMapView
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(356, 496)
            Me.Controls.Add(Me.ElementHost)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "PTFormMapView"
            Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "PTFormOrderView"
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
