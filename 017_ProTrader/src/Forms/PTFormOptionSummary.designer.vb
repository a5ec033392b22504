Namespace Forms
Partial Public Class PTFormOptionSummary
    Inherits PTFormPrices

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTFormOptionSummary))
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.PTOptionSummaryGrid = New ProTrader.Controls.PTGridDE
        Me.PTOptionSummaryGridView = New ProTrader.Controls.PTGridDEView
        Me.TabControlPutinds = New DevExpress.XtraTab.XtraTabControl
        Me.TabControlPutinds.LookAndFeel.UseDefaultLookAndFeel = True
        Me.TabControlPutinds.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Skin
        Me.TabControlPutinds.LookAndFeel.UseWindowsXPTheme = False
        Me.TabControlPutinds.LookAndFeel.SetSkinStyle("Seven Classic")
        Me.TabPageAll = New DevExpress.XtraTab.XtraTabPage
        Me.TabPageCalls = New DevExpress.XtraTab.XtraTabPage
        Me.TabPagePuts = New DevExpress.XtraTab.XtraTabPage
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.AccountSelector = New ProTrader.Controls.PTAccountSelector
        Me.ButtonUpdate = New ProTrader.Controls.PTWaitButton
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.LabelAcc = New System.Windows.Forms.Label
        Me.PanelBottom.SuspendLayout()
        CType(Me.PTOptionSummaryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PTOptionSummaryGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControlPutinds.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelBottom.Controls.Add(Me.PTOptionSummaryGrid)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBottom.Location = New System.Drawing.Point(0, 24)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(856, 242)
        Me.PanelBottom.TabIndex = 6
        '
        'PTOptionSummaryGrid
        '
        Me.PTOptionSummaryGrid.Location = New System.Drawing.Point(488, 8)
        Me.PTOptionSummaryGrid.MainView = Me.PTOptionSummaryGridView
        Me.PTOptionSummaryGrid.Name = "PTOptionSummaryGrid"
        Me.PTOptionSummaryGrid.Size = New System.Drawing.Size(176, 40)
        Me.PTOptionSummaryGrid.TabIndex = 3
        Me.PTOptionSummaryGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PTOptionSummaryGridView})
        '
        'PTOptionSummaryGridView
        '
        Me.PTOptionSummaryGridView.GridControl = Me.PTOptionSummaryGrid
        Me.PTOptionSummaryGridView.MouseOverColumnFieldName = ""
        Me.PTOptionSummaryGridView.MouseOverRowHandle = System.Int32.MinValue
        Me.PTOptionSummaryGridView.Name = "PTOptionSummaryGridView"
        Me.PTOptionSummaryGridView.Resizing = False
        Me.PTOptionSummaryGridView.SaveHeaderFont = Nothing
        Me.PTOptionSummaryGridView.SaveRowFont = Nothing
        Me.PTOptionSummaryGridView.ShowingPopup = False
        '
        'TabControlPutinds
        '
        Me.TabControlPutinds.TabPages.Add(Me.TabPageAll)
        Me.TabControlPutinds.TabPages.Add(Me.TabPageCalls)
        Me.TabControlPutinds.TabPages.Add(Me.TabPagePuts)
        Me.TabControlPutinds.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TabControlPutinds.Location = New System.Drawing.Point(0, 8)
        Me.TabControlPutinds.Name = "TabControlPutinds"
        Me.TabControlPutinds.Padding = New System.Windows.Forms.Padding(3)
        Me.TabControlPutinds.SelectedTabPageIndex = 0
        Me.TabControlPutinds.Size = New System.Drawing.Size(852, 24)
        Me.TabControlPutinds.TabIndex = 0
        '
        'TabPageAll
        '
        Me.TabPageAll.Location = New System.Drawing.Point(4, 28)
        Me.TabPageAll.Name = "TabPageAll"
        Me.TabPageAll.Size = New System.Drawing.Size(844, 0)
        Me.TabPageAll.TabIndex = 0
        Me.TabPageAll.Text = "All"
        '
        'TabPageCalls
        '
        Me.TabPageCalls.BackColor = System.Drawing.SystemColors.Control
        Me.TabPageCalls.Location = New System.Drawing.Point(4, 28)
        Me.TabPageCalls.Name = "TabPageCalls"
        Me.TabPageCalls.Size = New System.Drawing.Size(844, 0)
        Me.TabPageCalls.TabIndex = 1
        Me.TabPageCalls.Text = "Calls"
        '
        'TabPagePuts
        '
        Me.TabPagePuts.BackColor = System.Drawing.SystemColors.Control
        Me.TabPagePuts.Location = New System.Drawing.Point(4, 28)
        Me.TabPagePuts.Name = "TabPagePuts"
        Me.TabPagePuts.Size = New System.Drawing.Size(844, 0)
        Me.TabPagePuts.TabIndex = 2
        Me.TabPagePuts.Text = "Puts"
        '
        'PanelTop
        '
        Me.PanelTop.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelTop.Controls.Add(Me.AccountSelector)
        Me.PanelTop.Controls.Add(Me.ButtonUpdate)
        Me.PanelTop.Controls.Add(Me.LabelAcc)
        Me.PanelTop.Controls.Add(Me.TabControlPutinds)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(856, 40)
        Me.PanelTop.TabIndex = 5
        '
        'AccountSelector
        '
        Me.AccountSelector.IgnorePersonComboText = False
        Me.AccountSelector.Location = New System.Drawing.Point(72, 8)
        Me.AccountSelector.Name = "AccountSelector"
        Me.AccountSelector.PersonWidthPercent = 60
        Me.AccountSelector.Size = New System.Drawing.Size(192, 21)
        Me.AccountSelector.TabIndex = 4
        '
        'ButtonUpdate
        '
        Me.ButtonUpdate.Location = New System.Drawing.Point(288, 6)
        Me.ButtonUpdate.Name = "ButtonUpdate"
        Me.ButtonUpdate.Size = New System.Drawing.Size(112, 24)
        Me.ButtonUpdate.TabIndex = 7
        '
        'ToolTip
        '
        '
        'LabelAcc
        '
        Me.LabelAcc.AutoSize = True
        Me.LabelAcc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAcc.Location = New System.Drawing.Point(295, 12)
        Me.LabelAcc.Name = "LabelAcc"
        Me.LabelAcc.Size = New System.Drawing.Size(45, 13)
        Me.LabelAcc.TabIndex = 6
        Me.LabelAcc.Text = "Label2"
        '
        'PTFormOptionSummary
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(856, 266)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.Name = "PTFormOptionSummary"
        Me.NormalLocation = New System.Drawing.Point(13, 13)
        Me.NormalSize = New System.Drawing.Size(864, 300)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "dealer opt"
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.PTOptionSummaryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PTOptionSummaryGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControlPutinds.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PTOptionSummaryGrid As ProTrader.Controls.PTGridDE
    Friend WithEvents PTOptionSummaryGridView As ProTrader.Controls.PTGridDEView
    Friend WithEvents TabControlPutinds As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents TabPageAll As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TabPageCalls As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TabPagePuts As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AccountSelector As ProTrader.Controls.PTAccountSelector
    Friend WithEvents LabelAcc As System.Windows.Forms.Label
    Friend WithEvents ButtonUpdate As ProTrader.Controls.PTWaitButton
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip

End Class
End Namespace
