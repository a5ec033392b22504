Namespace Controls
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class PTAccountSelector
        Inherits EvtaTro.Tools.Common.UI.DevEx.Controls.AccountSelectorControlBase

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
                If Not mAccountManager Is Nothing Then
                    mAccountManager.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents PanelLine As System.Windows.Forms.Panel
        Friend WithEvents cboOffices As System.Windows.Forms.ComboBox
        Friend WithEvents cboPersons As System.Windows.Forms.ComboBox
        Friend WithEvents TextBoxPerson As System.Windows.Forms.TextBox


        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.PanelLine = New System.Windows.Forms.Panel
            Me.cboPersons = New System.Windows.Forms.ComboBox
            Me.cboOffices = New System.Windows.Forms.ComboBox
            Me.TextBoxPerson = New System.Windows.Forms.TextBox
            Me.SuspendLayout()
            '
            'PanelLine
            '
            Me.PanelLine.BackColor = System.Drawing.SystemColors.ControlDark
            Me.PanelLine.Location = New System.Drawing.Point(120, 8)
            Me.PanelLine.Name = "PanelLine"
            Me.PanelLine.Size = New System.Drawing.Size(10, 1)
            Me.PanelLine.TabIndex = 5
            '
            'cboPersons
            '
            Me.cboPersons.Location = New System.Drawing.Point(128, 0)
            Me.cboPersons.Name = "cboPersons"
            Me.cboPersons.Size = New System.Drawing.Size(104, 21)
            Me.cboPersons.TabIndex = 4
            '
            'cboOffices
            '
            Me.cboOffices.Location = New System.Drawing.Point(0, 0)
            Me.cboOffices.Name = "cboOffices"
            Me.cboOffices.Size = New System.Drawing.Size(121, 21)
            Me.cboOffices.TabIndex = 3
            '
            'TextBoxPerson
            '
            Me.TextBoxPerson.Location = New System.Drawing.Point(144, 0)
            Me.TextBoxPerson.Name = "TextBoxPerson"
            Me.TextBoxPerson.Size = New System.Drawing.Size(30, 20)
            Me.TextBoxPerson.TabIndex = 7
            Me.TextBoxPerson.Text = "TextBox1"
            '
            'PTAccountSelector
            '
            Me.Controls.Add(Me.TextBoxPerson)
            Me.Controls.Add(Me.PanelLine)
            Me.Controls.Add(Me.cboPersons)
            Me.Controls.Add(Me.cboOffices)
            Me.Name = "PTAccountSelector"
            Me.Size = New System.Drawing.Size(232, 21)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub


    End Class
End Namespace
