Namespace Forms
Partial Class PTFormTradingDefaults
    Inherits PTForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If Not (Main.workspace Is Nothing) Then
                RemoveHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents LabelOrderSize As System.Windows.Forms.Label
    Friend WithEvents LabelStopLimitGap As System.Windows.Forms.Label
    Friend WithEvents TextBoxOrderSize As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxStopLimitGap As System.Windows.Forms.TextBox
    Friend WithEvents InteractiveOrderRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents SingleClickOrderRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents SelectOrderPreferenceGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents DoublickOrderRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents chkEnableBuyAndSellButtons As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTFormTradingDefaults))
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.LabelOrderSize = New System.Windows.Forms.Label()
        Me.LabelStopLimitGap = New System.Windows.Forms.Label()
        Me.TextBoxOrderSize = New System.Windows.Forms.TextBox()
        Me.TextBoxStopLimitGap = New System.Windows.Forms.TextBox()
        Me.chkEnableBuyAndSellButtons = New System.Windows.Forms.CheckBox()
        Me.SingleClickOrderRadioButton = New System.Windows.Forms.RadioButton()
        Me.SelectOrderPreferenceGroupBox = New System.Windows.Forms.GroupBox()
        Me.InteractiveOrderRadioButton = New System.Windows.Forms.RadioButton()
        Me.DoublickOrderRadioButton = New System.Windows.Forms.RadioButton()
        Me.SelectOrderPreferenceGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(35, 242)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(88, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "Button1"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(139, 242)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Button2"
        '
        'LabelOrderSize
        '
        Me.LabelOrderSize.Location = New System.Drawing.Point(16, 16)
        Me.LabelOrderSize.Name = "LabelOrderSize"
        Me.LabelOrderSize.Size = New System.Drawing.Size(112, 23)
        Me.LabelOrderSize.TabIndex = 2
        Me.LabelOrderSize.Text = "Label1"
        '
        'LabelStopLimitGap
        '
        Me.LabelStopLimitGap.Location = New System.Drawing.Point(16, 56)
        Me.LabelStopLimitGap.Name = "LabelStopLimitGap"
        Me.LabelStopLimitGap.Size = New System.Drawing.Size(112, 23)
        Me.LabelStopLimitGap.TabIndex = 3
        Me.LabelStopLimitGap.Text = "Label2"
        '
        'TextBoxOrderSize
        '
        Me.TextBoxOrderSize.Location = New System.Drawing.Point(144, 16)
        Me.TextBoxOrderSize.Name = "TextBoxOrderSize"
        Me.TextBoxOrderSize.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxOrderSize.TabIndex = 4
        Me.TextBoxOrderSize.Text = "TextBox1"
        '
        'TextBoxStopLimitGap
        '
        Me.TextBoxStopLimitGap.Location = New System.Drawing.Point(144, 56)
        Me.TextBoxStopLimitGap.Name = "TextBoxStopLimitGap"
        Me.TextBoxStopLimitGap.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxStopLimitGap.TabIndex = 5
        Me.TextBoxStopLimitGap.Text = "TextBox2"
        '
        'chkEnableBuyAndSellButtons
        '
        Me.chkEnableBuyAndSellButtons.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEnableBuyAndSellButtons.Location = New System.Drawing.Point(19, 91)
        Me.chkEnableBuyAndSellButtons.Name = "chkEnableBuyAndSellButtons"
        Me.chkEnableBuyAndSellButtons.Size = New System.Drawing.Size(225, 24)
        Me.chkEnableBuyAndSellButtons.TabIndex = 6
        Me.chkEnableBuyAndSellButtons.Text = "CheckBox1"
        '
        'SingleClickOrderRadioButton
        '
        Me.SingleClickOrderRadioButton.AutoSize = True
        Me.SingleClickOrderRadioButton.Location = New System.Drawing.Point(6, 19)
        Me.SingleClickOrderRadioButton.Name = "SingleClickOrderRadioButton"
        Me.SingleClickOrderRadioButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SingleClickOrderRadioButton.Size = New System.Drawing.Size(109, 17)
        Me.SingleClickOrderRadioButton.TabIndex = 9
        Me.SingleClickOrderRadioButton.TabStop = True
        Me.SingleClickOrderRadioButton.Text = "Single Click Order"
        Me.SingleClickOrderRadioButton.UseVisualStyleBackColor = True
        '
        'SelectOrderPreferenceGroupBox
        '
        Me.SelectOrderPreferenceGroupBox.Controls.Add(Me.InteractiveOrderRadioButton)
        Me.SelectOrderPreferenceGroupBox.Controls.Add(Me.DoublickOrderRadioButton)
        Me.SelectOrderPreferenceGroupBox.Controls.Add(Me.SingleClickOrderRadioButton)
        Me.SelectOrderPreferenceGroupBox.Location = New System.Drawing.Point(19, 133)
        Me.SelectOrderPreferenceGroupBox.Name = "SelectOrderPreferenceGroupBox"
        Me.SelectOrderPreferenceGroupBox.Size = New System.Drawing.Size(225, 92)
        Me.SelectOrderPreferenceGroupBox.TabIndex = 10
        Me.SelectOrderPreferenceGroupBox.TabStop = False
        Me.SelectOrderPreferenceGroupBox.Text = "Select Order Preference"
        '
        'InteractiveOrderRadioButton
        '
        Me.InteractiveOrderRadioButton.AutoSize = True
        Me.InteractiveOrderRadioButton.Location = New System.Drawing.Point(6, 40)
        Me.InteractiveOrderRadioButton.Name = "InteractiveOrderRadioButton"
        Me.InteractiveOrderRadioButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.InteractiveOrderRadioButton.Size = New System.Drawing.Size(104, 17)
        Me.InteractiveOrderRadioButton.TabIndex = 9
        Me.InteractiveOrderRadioButton.TabStop = True
        Me.InteractiveOrderRadioButton.Text = "Interactive Order"
        Me.InteractiveOrderRadioButton.UseVisualStyleBackColor = True
        '
        'DoublickOrderRadioButton
        '
        Me.DoublickOrderRadioButton.AutoSize = True
        Me.DoublickOrderRadioButton.Location = New System.Drawing.Point(6, 61)
        Me.DoublickOrderRadioButton.Name = "DoublickOrderRadioButton"
        Me.DoublickOrderRadioButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DoublickOrderRadioButton.Size = New System.Drawing.Size(114, 17)
        Me.DoublickOrderRadioButton.TabIndex = 10
        Me.DoublickOrderRadioButton.TabStop = True
        Me.DoublickOrderRadioButton.Text = "Double Click Order"
        Me.DoublickOrderRadioButton.UseVisualStyleBackColor = True
        '
        'PTFormTradingDefaults
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(262, 288)
        Me.Controls.Add(Me.SelectOrderPreferenceGroupBox)
        Me.Controls.Add(Me.chkEnableBuyAndSellButtons)
        Me.Controls.Add(Me.TextBoxStopLimitGap)
        Me.Controls.Add(Me.TextBoxOrderSize)
        Me.Controls.Add(Me.LabelStopLimitGap)
        Me.Controls.Add(Me.LabelOrderSize)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "PTFormTradingDefaults"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.SelectOrderPreferenceGroupBox.ResumeLayout(False)
        Me.SelectOrderPreferenceGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
