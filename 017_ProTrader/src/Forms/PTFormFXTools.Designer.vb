Namespace Forms
Partial Class PTFormFXTools
    Inherits PTForm

    Friend WithEvents pnlTool As System.Windows.Forms.Panel

    Private Sub InitializeComponent()
        Me.pnlTool = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'pnlTool
        '
        Me.pnlTool.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.pnlTool.AutoScroll = True
        Me.pnlTool.Location = New System.Drawing.Point(0, 0)
        Me.pnlTool.Name = "pnlTool"
        Me.pnlTool.Size = New System.Drawing.Size(359, 315)
        Me.pnlTool.TabIndex = 0
        '
        'PTFormFXTools
        '
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(360, 318)
        Me.Controls.Add(Me.pnlTool)
        Me.Name = "PTFormFXTools"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
