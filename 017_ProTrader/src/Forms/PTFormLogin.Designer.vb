Namespace Forms
Partial Class PTFormLogin
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents bgwLogin As System.ComponentModel.BackgroundWorker
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.bgwLogin = New System.ComponentModel.BackgroundWorker
        Me.ElementHost = New ProTrader.Controls.PTWPFElementHost()
        Me.picSplash = New System.Windows.Forms.PictureBox()
        CType(Me.picSplash, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ElementHost
        '
        Me.ElementHost.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ElementHost.Location = New System.Drawing.Point(0, 92)
        Me.ElementHost.Name = "ElementHost"
        Me.ElementHost.Size = New System.Drawing.Size(418, 128)
        Me.ElementHost.TabIndex = 0
        '
        'picSplash
        '
        Me.picSplash.Dock = System.Windows.Forms.DockStyle.Top
        Me.picSplash.Location = New System.Drawing.Point(0, 0)
        Me.picSplash.Name = "picSplash"
        Me.picSplash.Size = New System.Drawing.Size(418, 95)
        Me.picSplash.TabIndex = 19
        Me.picSplash.TabStop = False
        '
        'PTFormLogin
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(418, 220)
        Me.ControlBox = False
        Me.Controls.Add(Me.picSplash)
        Me.Controls.Add(Me.ElementHost)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PTFormLogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmLogin"
        CType(Me.picSplash, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ElementHost As Controls.PTWPFElementHost
    Friend WithEvents picSplash As System.Windows.Forms.PictureBox
End Class
End Namespace
