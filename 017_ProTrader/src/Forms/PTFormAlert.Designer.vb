Namespace Forms
Partial Class PTFormAlert
    Inherits PTFormPrices

    'Une substitution de Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        mDisposing = True
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If Not (ProTrader.Main.Main.workspace Is Nothing) Then
                RemoveHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur de formulaires Windows
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur de formulaires Windows
    'Elle peut être modifiée à l'aide du Concepteur de formulaires Windows.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelParamAndButtons = New System.Windows.Forms.Panel
        Me.PanelParam = New System.Windows.Forms.Panel
        Me.LabelSell = New System.Windows.Forms.Label
        Me.LabelBuy = New System.Windows.Forms.Label
        Me.ButtonDismiss = New System.Windows.Forms.Button
        Me.ButtonSell = New System.Windows.Forms.Button
        Me.ButtonBuy = New System.Windows.Forms.Button
        Me.GroupBoxAlert = New System.Windows.Forms.GroupBox
        Me.NumericUpDownLimit = New System.Windows.Forms.NumericUpDown
        Me.GroupBoxOption = New System.Windows.Forms.GroupBox
        Me.NumericUpDownStrike = New System.Windows.Forms.NumericUpDown
        Me.cboExpiry = New System.Windows.Forms.ComboBox
        Me.LabelStrike = New System.Windows.Forms.Label
        Me.LabelExpiry = New System.Windows.Forms.Label
        Me.RadioButtonPut = New System.Windows.Forms.RadioButton
        Me.RadioButtonCall = New System.Windows.Forms.RadioButton
        Me.GroupBoxCash = New System.Windows.Forms.GroupBox
        Me.RadioButtonCash = New System.Windows.Forms.RadioButton
        Me.GroupBoxProduct = New System.Windows.Forms.GroupBox
        Me.cboProduct = New System.Windows.Forms.ComboBox
        Me.PanelParamAndButtons.SuspendLayout()
        Me.PanelParam.SuspendLayout()
        Me.GroupBoxAlert.SuspendLayout()
        CType(Me.NumericUpDownLimit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxOption.SuspendLayout()
        CType(Me.NumericUpDownStrike, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxCash.SuspendLayout()
        Me.GroupBoxProduct.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolTip
        '
        Me.ToolTip.ShowAlways = True
        '
        'PanelParamAndButtons
        '
        Me.PanelParamAndButtons.Controls.Add(Me.PanelParam)
        Me.PanelParamAndButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelParamAndButtons.Location = New System.Drawing.Point(0, 0)
        Me.PanelParamAndButtons.Name = "PanelParamAndButtons"
        Me.PanelParamAndButtons.Size = New System.Drawing.Size(394, 192)
        Me.PanelParamAndButtons.TabIndex = 16
        '
        'PanelParam
        '
        Me.PanelParam.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelParam.Controls.Add(Me.LabelSell)
        Me.PanelParam.Controls.Add(Me.LabelBuy)
        Me.PanelParam.Controls.Add(Me.ButtonDismiss)
        Me.PanelParam.Controls.Add(Me.ButtonSell)
        Me.PanelParam.Controls.Add(Me.ButtonBuy)
        Me.PanelParam.Controls.Add(Me.GroupBoxAlert)
        Me.PanelParam.Controls.Add(Me.GroupBoxOption)
        Me.PanelParam.Controls.Add(Me.GroupBoxCash)
        Me.PanelParam.Controls.Add(Me.GroupBoxProduct)
        Me.PanelParam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelParam.Location = New System.Drawing.Point(0, 0)
        Me.PanelParam.Name = "PanelParam"
        Me.PanelParam.Size = New System.Drawing.Size(394, 192)
        Me.PanelParam.TabIndex = 17
        '
        'LabelSell
        '
        Me.LabelSell.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelSell.Location = New System.Drawing.Point(160, 112)
        Me.LabelSell.Name = "LabelSell"
        Me.LabelSell.Size = New System.Drawing.Size(123, 23)
        Me.LabelSell.TabIndex = 49
        Me.LabelSell.Text = "Label2"
        Me.LabelSell.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelBuy
        '
        Me.LabelBuy.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelBuy.Location = New System.Drawing.Point(13, 112)
        Me.LabelBuy.Name = "LabelBuy"
        Me.LabelBuy.Size = New System.Drawing.Size(123, 23)
        Me.LabelBuy.TabIndex = 48
        Me.LabelBuy.Text = "Label1"
        Me.LabelBuy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ButtonDismiss
        '
        Me.ButtonDismiss.Location = New System.Drawing.Point(302, 144)
        Me.ButtonDismiss.Name = "ButtonDismiss"
        Me.ButtonDismiss.Size = New System.Drawing.Size(75, 36)
        Me.ButtonDismiss.TabIndex = 17
        Me.ButtonDismiss.Text = "dim"
        '
        'ButtonSell
        '
        Me.ButtonSell.Location = New System.Drawing.Point(160, 144)
        Me.ButtonSell.Name = "ButtonSell"
        Me.ButtonSell.Size = New System.Drawing.Size(123, 36)
        Me.ButtonSell.TabIndex = 16
        Me.ButtonSell.Text = "Button2"
        '
        'ButtonBuy
        '
        Me.ButtonBuy.Location = New System.Drawing.Point(13, 144)
        Me.ButtonBuy.Name = "ButtonBuy"
        Me.ButtonBuy.Size = New System.Drawing.Size(123, 36)
        Me.ButtonBuy.TabIndex = 15
        Me.ButtonBuy.Text = "Button1"
        '
        'GroupBoxAlert
        '
        Me.GroupBoxAlert.Controls.Add(Me.NumericUpDownLimit)
        Me.GroupBoxAlert.Location = New System.Drawing.Point(13, 59)
        Me.GroupBoxAlert.Name = "GroupBoxAlert"
        Me.GroupBoxAlert.Size = New System.Drawing.Size(195, 43)
        Me.GroupBoxAlert.TabIndex = 47
        Me.GroupBoxAlert.TabStop = False
        Me.GroupBoxAlert.Text = "GroupBox1"
        '
        'NumericUpDownLimit
        '
        Me.NumericUpDownLimit.Location = New System.Drawing.Point(16, 14)
        Me.NumericUpDownLimit.Name = "NumericUpDownLimit"
        Me.NumericUpDownLimit.Size = New System.Drawing.Size(160, 20)
        Me.NumericUpDownLimit.TabIndex = 15
        '
        'GroupBoxOption
        '
        Me.GroupBoxOption.Controls.Add(Me.NumericUpDownStrike)
        Me.GroupBoxOption.Controls.Add(Me.cboExpiry)
        Me.GroupBoxOption.Controls.Add(Me.LabelStrike)
        Me.GroupBoxOption.Controls.Add(Me.LabelExpiry)
        Me.GroupBoxOption.Controls.Add(Me.RadioButtonPut)
        Me.GroupBoxOption.Controls.Add(Me.RadioButtonCall)
        Me.GroupBoxOption.Location = New System.Drawing.Point(217, 6)
        Me.GroupBoxOption.Name = "GroupBoxOption"
        Me.GroupBoxOption.Size = New System.Drawing.Size(160, 96)
        Me.GroupBoxOption.TabIndex = 46
        Me.GroupBoxOption.TabStop = False
        Me.GroupBoxOption.Text = "GroupBox3"
        '
        'NumericUpDownStrike
        '
        Me.NumericUpDownStrike.Increment = New Decimal(New Integer() {25, 0, 0, 131072})
        Me.NumericUpDownStrike.Location = New System.Drawing.Point(68, 69)
        Me.NumericUpDownStrike.Name = "NumericUpDownStrike"
        Me.NumericUpDownStrike.Size = New System.Drawing.Size(80, 20)
        Me.NumericUpDownStrike.TabIndex = 7
        '
        'cboExpiry
        '
        Me.cboExpiry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboExpiry.Location = New System.Drawing.Point(68, 45)
        Me.cboExpiry.Name = "cboExpiry"
        Me.cboExpiry.Size = New System.Drawing.Size(80, 21)
        Me.cboExpiry.TabIndex = 6
        Me.cboExpiry.Text = "ComboBox1"
        '
        'LabelStrike
        '
        Me.LabelStrike.Location = New System.Drawing.Point(16, 69)
        Me.LabelStrike.Name = "LabelStrike"
        Me.LabelStrike.Size = New System.Drawing.Size(40, 23)
        Me.LabelStrike.TabIndex = 36
        Me.LabelStrike.Text = "Label2"
        '
        'LabelExpiry
        '
        Me.LabelExpiry.Location = New System.Drawing.Point(16, 45)
        Me.LabelExpiry.Name = "LabelExpiry"
        Me.LabelExpiry.Size = New System.Drawing.Size(40, 23)
        Me.LabelExpiry.TabIndex = 35
        Me.LabelExpiry.Text = "Label1"
        '
        'RadioButtonPut
        '
        Me.RadioButtonPut.AutoCheck = False
        Me.RadioButtonPut.Location = New System.Drawing.Point(96, 16)
        Me.RadioButtonPut.Name = "RadioButtonPut"
        Me.RadioButtonPut.Size = New System.Drawing.Size(46, 24)
        Me.RadioButtonPut.TabIndex = 5
        Me.RadioButtonPut.TabStop = True
        Me.RadioButtonPut.Text = "RadioButton3"
        '
        'RadioButtonCall
        '
        Me.RadioButtonCall.AutoCheck = False
        Me.RadioButtonCall.Location = New System.Drawing.Point(33, 16)
        Me.RadioButtonCall.Name = "RadioButtonCall"
        Me.RadioButtonCall.Size = New System.Drawing.Size(55, 24)
        Me.RadioButtonCall.TabIndex = 4
        Me.RadioButtonCall.TabStop = True
        Me.RadioButtonCall.Text = "RadioButton2"
        '
        'GroupBoxCash
        '
        Me.GroupBoxCash.Controls.Add(Me.RadioButtonCash)
        Me.GroupBoxCash.Location = New System.Drawing.Point(143, 6)
        Me.GroupBoxCash.Name = "GroupBoxCash"
        Me.GroupBoxCash.Size = New System.Drawing.Size(64, 43)
        Me.GroupBoxCash.TabIndex = 45
        Me.GroupBoxCash.TabStop = False
        Me.GroupBoxCash.Text = "GroupBox2"
        '
        'RadioButtonCash
        '
        Me.RadioButtonCash.AutoCheck = False
        Me.RadioButtonCash.Location = New System.Drawing.Point(26, 16)
        Me.RadioButtonCash.Name = "RadioButtonCash"
        Me.RadioButtonCash.Size = New System.Drawing.Size(16, 24)
        Me.RadioButtonCash.TabIndex = 3
        Me.RadioButtonCash.TabStop = True
        '
        'GroupBoxProduct
        '
        Me.GroupBoxProduct.Controls.Add(Me.cboProduct)
        Me.GroupBoxProduct.Location = New System.Drawing.Point(13, 6)
        Me.GroupBoxProduct.Name = "GroupBoxProduct"
        Me.GroupBoxProduct.Size = New System.Drawing.Size(120, 43)
        Me.GroupBoxProduct.TabIndex = 44
        Me.GroupBoxProduct.TabStop = False
        Me.GroupBoxProduct.Text = "GroupBox1"
        '
        'cboProduct
        '
        Me.cboProduct.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProduct.Location = New System.Drawing.Point(16, 16)
        Me.cboProduct.Name = "cboProduct"
        Me.cboProduct.Size = New System.Drawing.Size(88, 21)
        Me.cboProduct.TabIndex = 2
        '
        'PTFormAlert
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.ButtonDismiss
        Me.ClientSize = New System.Drawing.Size(394, 192)
        Me.Controls.Add(Me.PanelParamAndButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "PTFormAlert"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PTFormAlert"
        Me.PanelParamAndButtons.ResumeLayout(False)
        Me.PanelParam.ResumeLayout(False)
        Me.GroupBoxAlert.ResumeLayout(False)
        CType(Me.NumericUpDownLimit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxOption.ResumeLayout(False)
        CType(Me.NumericUpDownStrike, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxCash.ResumeLayout(False)
        Me.GroupBoxProduct.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelParamAndButtons As System.Windows.Forms.Panel
    Friend WithEvents PanelParam As System.Windows.Forms.Panel
    Friend WithEvents cboProduct As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButtonCash As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonPut As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonCall As System.Windows.Forms.RadioButton
    Friend WithEvents NumericUpDownStrike As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboExpiry As System.Windows.Forms.ComboBox
    Friend WithEvents LabelStrike As System.Windows.Forms.Label
    Friend WithEvents LabelExpiry As System.Windows.Forms.Label
    Friend WithEvents GroupBoxProduct As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxCash As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxOption As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonSell As System.Windows.Forms.Button
    Friend WithEvents ButtonBuy As System.Windows.Forms.Button
    Friend WithEvents ButtonDismiss As System.Windows.Forms.Button
    Friend WithEvents GroupBoxAlert As System.Windows.Forms.GroupBox
    Friend WithEvents NumericUpDownLimit As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelBuy As System.Windows.Forms.Label
    Friend WithEvents LabelSell As System.Windows.Forms.Label

End Class
End Namespace
