Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

Namespace Forms
Partial Public Class PTFormDealerOptionSummary
    Inherits PTFormPrices

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTFormDealerOptionSummary))
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.PTDealerOptionSummaryGrid = New ProTrader.Controls.PTGridDE()
        Me.PTDealerOptionSummaryGridView = New ProTrader.Controls.PTGridDEView()
        Me.lblBook = New System.Windows.Forms.Label()
        Me.cboBook = New System.Windows.Forms.ComboBox()
        Me.TabControlPutinds = New DevExpress.XtraTab.XtraTabControl()
        Me.TabControlPutinds.LookAndFeel.UseDefaultLookAndFeel = True
        Me.TabControlPutinds.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Skin
        Me.TabControlPutinds.LookAndFeel.UseWindowsXPTheme = False
        Me.TabControlPutinds.LookAndFeel.SetSkinStyle("Seven Classic")
        Me.TabPageAll = New DevExpress.XtraTab.XtraTabPage()
        Me.TabPageCalls = New DevExpress.XtraTab.XtraTabPage()
        Me.TabPagePuts = New DevExpress.XtraTab.XtraTabPage()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.PanelBottom.SuspendLayout()
        CType(Me.PTDealerOptionSummaryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PTDealerOptionSummaryGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControlPutinds.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelBottom.Controls.Add(Me.PTDealerOptionSummaryGrid)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBottom.Location = New System.Drawing.Point(0, 24)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(856, 242)
        Me.PanelBottom.TabIndex = 6
        '
        'PTDealerOptionSummaryGrid
        '
        Me.PTDealerOptionSummaryGrid.Location = New System.Drawing.Point(488, 8)
        Me.PTDealerOptionSummaryGrid.MainView = Me.PTDealerOptionSummaryGridView
        Me.PTDealerOptionSummaryGrid.Name = "PTDealerOptionSummaryGrid"
        Me.PTDealerOptionSummaryGrid.Size = New System.Drawing.Size(176, 40)
        Me.PTDealerOptionSummaryGrid.TabIndex = 3
        Me.PTDealerOptionSummaryGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PTDealerOptionSummaryGridView})
        '
        'PTDealerOptionSummaryGridView
        '
        Me.PTDealerOptionSummaryGridView.GridControl = Me.PTDealerOptionSummaryGrid
        Me.PTDealerOptionSummaryGridView.MouseOverColumnFieldName = ""
        Me.PTDealerOptionSummaryGridView.MouseOverRowHandle = Integer.MinValue
        Me.PTDealerOptionSummaryGridView.Name = "PTDealerOptionSummaryGridView"
        Me.PTDealerOptionSummaryGridView.Resizing = False
        Me.PTDealerOptionSummaryGridView.SaveHeaderFont = Nothing
        Me.PTDealerOptionSummaryGridView.SaveRowFont = Nothing
        Me.PTDealerOptionSummaryGridView.ShowingPopup = False
        '
        'lblBook
        '
        Me.lblBook.AutoSize = True
        Me.lblBook.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblBook.Location = New System.Drawing.Point(295, 4)
        Me.lblBook.Name = "lblBook"
        Me.lblBook.Size = New System.Drawing.Size(45, 13)
        Me.lblBook.TabIndex = 0
        Me.lblBook.Text = "Label1"
        '
        'cboBook
        '
        Me.cboBook.Location = New System.Drawing.Point(342, 0)
        Me.cboBook.Name = "cboBook"
        Me.cboBook.Size = New System.Drawing.Size(96, 21)
        Me.cboBook.TabIndex = 1
        Me.cboBook.Text = "Loading..."
        '
        'TabControlPutinds
        '
        Me.TabControlPutinds.TabPages.Add(Me.TabPageAll)
        Me.TabControlPutinds.TabPages.Add(Me.TabPageCalls)
        Me.TabControlPutinds.TabPages.Add(Me.TabPagePuts)
        Me.TabControlPutinds.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControlPutinds.Location = New System.Drawing.Point(0, 0)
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
        Me.PanelTop.Controls.Add(Me.cboBook)
        Me.PanelTop.Controls.Add(Me.lblBook)
        Me.PanelTop.Controls.Add(Me.TabControlPutinds)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(856, 24)
        Me.PanelTop.TabIndex = 5
        '
        'PTFormDealerOptionSummary
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(856, 266)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.Name = "PTFormDealerOptionSummary"
        Me.NormalLocation = New System.Drawing.Point(13, 13)
        Me.NormalSize = New System.Drawing.Size(864, 300)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "dealer opt"
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.PTDealerOptionSummaryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PTDealerOptionSummaryGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControlPutinds.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
	Friend WithEvents PTDealerOptionSummaryGrid As ProTrader.Controls.PTGridDE
	Friend WithEvents PTDealerOptionSummaryGridView As ProTrader.Controls.PTGridDEView
	Friend WithEvents TabControlPutinds As DevExpress.XtraTab.XtraTabControl
	Friend WithEvents PanelTop As System.Windows.Forms.Panel
	Friend WithEvents TabPageAll As DevExpress.XtraTab.XtraTabPage
	Friend WithEvents TabPageCalls As DevExpress.XtraTab.XtraTabPage
	Friend WithEvents TabPagePuts As DevExpress.XtraTab.XtraTabPage
	Friend WithEvents lblBook As System.Windows.Forms.Label
	Friend WithEvents cboBook As System.Windows.Forms.ComboBox
End Class
End Namespace
