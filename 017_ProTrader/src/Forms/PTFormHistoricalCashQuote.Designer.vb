Namespace Forms
Partial Class PTFormHistoricalCashQuote
    Inherits ProTrader.Forms.PTFormCashQuoteGrid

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
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents ButtonUpdate As System.Windows.Forms.Button
    Friend WithEvents DateTimePicker As Controls.PTDateTimePicker
    Friend WithEvents Timer As System.Windows.Forms.Timer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.DateTimePicker = New ProTrader.Controls.PTDateTimePicker
        Me.ButtonUpdate = New System.Windows.Forms.Button
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.PanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelTop.Controls.Add(Me.DateTimePicker)
        Me.PanelTop.Controls.Add(Me.ButtonUpdate)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(648, 40)
        Me.PanelTop.TabIndex = 1
        '
        'DateTimePicker
        '
        Me.DateTimePicker.CustomFormat = "mm"
        Me.DateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePicker.Location = New System.Drawing.Point(16, 8)
        Me.DateTimePicker.Name = "DateTimePicker"
        Me.DateTimePicker.Size = New System.Drawing.Size(154, 20)
        Me.DateTimePicker.AllowFutureDates = False
        Me.DateTimePicker.TabIndex = 1
        '
        'ButtonUpdate
        '
        Me.ButtonUpdate.Location = New System.Drawing.Point(184, 8)
        Me.ButtonUpdate.Name = "ButtonUpdate"
        Me.ButtonUpdate.TabIndex = 2
        Me.ButtonUpdate.Text = "Button1"
        '
        'PTFormHistoricalCashQuote
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(648, 126)
        Me.Controls.Add(Me.PanelTop)
        Me.MinimumSize = New System.Drawing.Size(290, 0)
        Me.Name = "PTFormHistoricalCashQuote"
        Me.Text = "historical cash"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.PanelTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
