Namespace Forms
Partial Class PTFormDealerCashSummary
    Inherits ProTrader.Forms.PTFormPrices

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PTDealerCashSummaryGrid As ProTrader.Controls.PTGridDE
    Friend WithEvents PTDealerCashSummaryGridView As ProTrader.Controls.PTGridDEView
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents lblBook As System.Windows.Forms.Label
    Friend WithEvents cboBook As System.Windows.Forms.ComboBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.PTDealerCashSummaryGrid = New ProTrader.Controls.PTGridDE()
        Me.PTDealerCashSummaryGridView = New ProTrader.Controls.PTGridDEView()
        Me.lblBook = New System.Windows.Forms.Label()
        Me.cboBook = New System.Windows.Forms.ComboBox()
        Me.PanelBottom.SuspendLayout()
        CType(Me.PTDealerCashSummaryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PTDealerCashSummaryGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelBottom.Controls.Add(Me.PTDealerCashSummaryGrid)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 40)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(296, 224)
        Me.PanelBottom.TabIndex = 4
        '
        'PTDealerCashSummaryGrid
        '
        Me.PTDealerCashSummaryGrid.Location = New System.Drawing.Point(52, 4)
        Me.PTDealerCashSummaryGrid.MainView = Me.PTDealerCashSummaryGridView
        Me.PTDealerCashSummaryGrid.Name = "PTDealerCashSummaryGrid"
        Me.PTDealerCashSummaryGrid.Size = New System.Drawing.Size(176, 40)
        Me.PTDealerCashSummaryGrid.TabIndex = 3
        Me.PTDealerCashSummaryGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PTDealerCashSummaryGridView})
        '
        'PTDealerCashSummaryGridView
        '
        Me.PTDealerCashSummaryGridView.GridControl = Me.PTDealerCashSummaryGrid
        Me.PTDealerCashSummaryGridView.MouseOverColumnFieldName = ""
        Me.PTDealerCashSummaryGridView.MouseOverRowHandle = Integer.MinValue
        Me.PTDealerCashSummaryGridView.Name = "PTDealerCashSummaryGridView"
        Me.PTDealerCashSummaryGridView.Resizing = False
        Me.PTDealerCashSummaryGridView.SaveHeaderFont = Nothing
        Me.PTDealerCashSummaryGridView.SaveRowFont = Nothing
        Me.PTDealerCashSummaryGridView.ShowingPopup = False
        '
        'lblBook
        '
        Me.lblBook.AutoSize = True
        Me.lblBook.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblBook.Location = New System.Drawing.Point(32, 8)
        Me.lblBook.Name = "lblBook"
        Me.lblBook.Size = New System.Drawing.Size(40, 16)
        Me.lblBook.TabIndex = 0
        Me.lblBook.Text = "Label1"
        '
        'cboBook
        '
        Me.cboBook.Location = New System.Drawing.Point(72, 8)
        Me.cboBook.Name = "cboBook"
        Me.cboBook.Size = New System.Drawing.Size(96, 21)
        Me.cboBook.TabIndex = 1
        Me.cboBook.Text = "Loading..."
        '
        'PTFormDealerCashSummary
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.cboBook)
        Me.Controls.Add(Me.lblBook)
        Me.Controls.Add(Me.PanelBottom)
        Me.Name = "PTFormDealerCashSummary"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.PTDealerCashSummaryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PTDealerCashSummaryGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
