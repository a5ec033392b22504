Namespace Forms
Partial Class PTFormOptionQuotesSheet
    Inherits PTFormCashQuoteExp

    'Overrides dispose so it can clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTA: È richiesta la procedura seguente da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelOptionGrid As System.Windows.Forms.Panel
    Friend WithEvents PtGridOptionDE As ProTrader.Controls.PTGridDE
    Friend WithEvents PtGridOptionView As ProTrader.Controls.PTGridDEView
    Friend WithEvents PanelRadioTab As System.Windows.Forms.Panel
    Friend WithEvents PanelRadio As System.Windows.Forms.Panel
    Friend WithEvents RadioButtonPuts As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonUpdate As ProTrader.Controls.PTWaitButton
    Friend WithEvents RadioButtonCalls As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ContextMenuEdit As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuAddAlert As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTFormOptionQuotesSheet))
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.PanelOptionGrid = New System.Windows.Forms.Panel()
        Me.PtGridOptionDE = New ProTrader.Controls.PTGridDE()
        Me.PtGridOptionView = New ProTrader.Controls.PTGridDEView()
        Me.PanelRadioTab = New System.Windows.Forms.Panel()
        Me.PanelRadio = New System.Windows.Forms.Panel()
        Me.RadioButtonPuts = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCalls = New System.Windows.Forms.RadioButton()
        Me.ButtonUpdate = New ProTrader.Controls.PTWaitButton()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContextMenuEdit = New System.Windows.Forms.ContextMenu()
        Me.MenuAddAlert = New System.Windows.Forms.MenuItem()
        Me.PanelBottom.SuspendLayout()
        Me.PanelOptionGrid.SuspendLayout()
        CType(Me.PtGridOptionDE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PtGridOptionView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRadioTab.SuspendLayout()
        Me.PanelRadio.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelBottom.Controls.Add(Me.PanelOptionGrid)
        Me.PanelBottom.Controls.Add(Me.PanelRadioTab)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 38)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(528, 192)
        Me.PanelBottom.TabIndex = 4
        '
        'PanelOptionGrid
        '
        Me.PanelOptionGrid.Controls.Add(Me.PtGridOptionDE)
        Me.PanelOptionGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelOptionGrid.Location = New System.Drawing.Point(0, 48)
        Me.PanelOptionGrid.Name = "PanelOptionGrid"
        Me.PanelOptionGrid.Size = New System.Drawing.Size(524, 140)
        Me.PanelOptionGrid.TabIndex = 6
        '
        'PtGridOptionDE
        '
        Me.PtGridOptionDE.AllowColumnAutoSize = True
        Me.PtGridOptionDE.Location = New System.Drawing.Point(0, 0)
        Me.PtGridOptionDE.MainView = Me.PtGridOptionView
        Me.PtGridOptionDE.Name = "PtGridOptionDE"
        Me.PtGridOptionDE.Size = New System.Drawing.Size(1200, 140)
        Me.PtGridOptionDE.TabIndex = 4
        Me.PtGridOptionDE.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PtGridOptionView})
        '
        'PtGridOptionView
        '
        Me.PtGridOptionView.GridControl = Me.PtGridOptionDE
        Me.PtGridOptionView.MouseOverColumnFieldName = ""
        Me.PtGridOptionView.MouseOverRowHandle = -2147483648
        Me.PtGridOptionView.Name = "PtGridOptionView"
        Me.PtGridOptionView.Resizing = False
        Me.PtGridOptionView.SaveHeaderFont = Nothing
        Me.PtGridOptionView.SaveRowFont = Nothing
        Me.PtGridOptionView.ShowingPopup = False
        Me.PtGridOptionView.OptionsCustomization.AllowColumnMoving = False
        '
        'PanelRadioTab
        '
        Me.PanelRadioTab.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelRadioTab.Controls.Add(Me.PanelRadio)
        Me.PanelRadioTab.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelRadioTab.Location = New System.Drawing.Point(0, 0)
        Me.PanelRadioTab.Name = "PanelRadioTab"
        Me.PanelRadioTab.Size = New System.Drawing.Size(524, 29)
        Me.PanelRadioTab.TabIndex = 5
        '
        'PanelRadio
        '
        Me.PanelRadio.Controls.Add(Me.RadioButtonPuts)
        Me.PanelRadio.Controls.Add(Me.RadioButtonCalls)
        Me.PanelRadio.Controls.Add(Me.ButtonUpdate)
        Me.PanelRadio.Location = New System.Drawing.Point(0, 0)
        Me.PanelRadio.Name = "PanelRadio"
        Me.PanelRadio.Size = New System.Drawing.Size(400, 24)
        Me.PanelRadio.TabIndex = 5
        '
        'RadioButtonPuts
        '
        Me.RadioButtonPuts.Location = New System.Drawing.Point(72, 4)
        Me.RadioButtonPuts.Name = "RadioButtonPuts"
        Me.RadioButtonPuts.Size = New System.Drawing.Size(48, 16)
        Me.RadioButtonPuts.TabIndex = 1
        Me.RadioButtonPuts.Text = "puts"
        '
        'RadioButtonCalls
        '
        Me.RadioButtonCalls.Location = New System.Drawing.Point(8, 4)
        Me.RadioButtonCalls.Name = "RadioButtonCalls"
        Me.RadioButtonCalls.Size = New System.Drawing.Size(56, 16)
        Me.RadioButtonCalls.TabIndex = 0
        Me.RadioButtonCalls.Text = "calls"
        '
        'ButtonUpdate
        '
        Me.ButtonUpdate.Location = New System.Drawing.Point(140, 0)
        Me.ButtonUpdate.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonUpdate.Name = "ButtonUpdate"
        Me.ButtonUpdate.Size = New System.Drawing.Size(112, 24)
        Me.ButtonUpdate.TabIndex = 2
        '
        'ToolTip
        '
        Me.ToolTip.AutoPopDelay = 86400000
        Me.ToolTip.InitialDelay = 500
        Me.ToolTip.ReshowDelay = 100
        '
        'ContextMenuEdit
        '
        Me.ContextMenuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuAddAlert})
        '
        'MenuAddAlert
        '
        Me.MenuAddAlert.Index = 0
        Me.MenuAddAlert.Text = "alert"
        '
        'PTFormOptionQuotesSheet
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(528, 230)
        Me.Controls.Add(Me.PanelBottom)
        Me.Name = "PTFormOptionQuotesSheet"
        Me.Text = "opt quotes sheet"
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelOptionGrid.ResumeLayout(False)
        CType(Me.PtGridOptionDE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PtGridOptionView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRadioTab.ResumeLayout(False)
        Me.PanelRadio.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
