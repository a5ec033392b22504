Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PTFormPleaseWait
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents LabelStatus As System.Windows.Forms.Label
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents LabelCopyrightYears As System.Windows.Forms.Label
    Friend WithEvents LabelProduct As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar
        Me.LabelStatus = New System.Windows.Forms.Label
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.LabelCopyrightYears = New System.Windows.Forms.Label
        Me.LabelProduct = New System.Windows.Forms.Label
        Me.PanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'ProgressBar
        '
        Me.ProgressBar.Enabled = False
        Me.ProgressBar.Location = New System.Drawing.Point(0, 96)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(418, 10)
        Me.ProgressBar.TabIndex = 8
        '
        'LabelStatus
        '
        Me.LabelStatus.Location = New System.Drawing.Point(8, 128)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(400, 16)
        Me.LabelStatus.TabIndex = 11
        Me.LabelStatus.Text = "messages"
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.Color.RoyalBlue
        Me.PanelTop.Controls.Add(Me.LabelCopyrightYears)
        Me.PanelTop.Controls.Add(Me.LabelProduct)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(418, 96)
        Me.PanelTop.TabIndex = 12
        '
        'LabelCopyrightYears
        '
        Me.LabelCopyrightYears.AutoSize = True
        Me.LabelCopyrightYears.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCopyrightYears.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.LabelCopyrightYears.Location = New System.Drawing.Point(8, 72)
        Me.LabelCopyrightYears.Name = "LabelCopyrightYears"
        Me.LabelCopyrightYears.Size = New System.Drawing.Size(27, 16)
        Me.LabelCopyrightYears.TabIndex = 4
        Me.LabelCopyrightYears.Text = "copy"
        '
        'LabelProduct
        '
        Me.LabelProduct.BackColor = System.Drawing.Color.RoyalBlue
        Me.LabelProduct.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelProduct.ForeColor = System.Drawing.Color.Yellow
        Me.LabelProduct.Location = New System.Drawing.Point(69, 24)
        Me.LabelProduct.Name = "LabelProduct"
        Me.LabelProduct.Size = New System.Drawing.Size(280, 31)
        Me.LabelProduct.TabIndex = 3
        Me.LabelProduct.Text = "ProTrader"
        Me.LabelProduct.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PTFormPleaseWait
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(418, 168)
        Me.ControlBox = False
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.LabelStatus)
        Me.Controls.Add(Me.ProgressBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PTFormPleaseWait"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmPleaseWait"
        Me.PanelTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
