Namespace Forms
Partial Class PTFormOptionQuant
    Inherits PTFormPrices

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents panelGrid As System.Windows.Forms.Panel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Private components As System.ComponentModel.IContainer

    Private WithEvents PTOptionQuantGrid As ProTrader.Controls.PTGridDE
    Friend WithEvents PTOptionQuantGridView As ProTrader.Controls.PTGridDEView
    Friend WithEvents panelFooter As System.Windows.Forms.Panel
    Friend WithEvents lblFooter As System.Windows.Forms.Label
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.panelFooter = New System.Windows.Forms.Panel
        Me.lblFooter = New System.Windows.Forms.Label
        Me.panelGrid = New System.Windows.Forms.Panel
        Me.PTOptionQuantGrid = New ProTrader.Controls.PTGridDE
        Me.PTOptionQuantGridView = New ProTrader.Controls.PTGridDEView
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.panelFooter.SuspendLayout()
        Me.panelGrid.SuspendLayout()
        CType(Me.PTOptionQuantGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PTOptionQuantGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panelFooter
        '
        Me.panelFooter.AutoSize = True
        Me.panelFooter.Controls.Add(Me.lblFooter)
        Me.panelFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelFooter.Location = New System.Drawing.Point(0, 244)
        Me.panelFooter.Name = "Panel1"
        Me.panelFooter.Size = New System.Drawing.Size(623, 15)
        Me.panelFooter.TabIndex = 3
        '
        'lblFooter
        '
        Me.lblFooter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFooter.AutoSize = True
        Me.lblFooter.Location = New System.Drawing.Point(3, 2)
        Me.lblFooter.Name = "lblFooter"
        Me.lblFooter.Size = New System.Drawing.Size(0, 13)
        Me.lblFooter.TabIndex = 0
        '
        'panelGrid
        '
        Me.panelGrid.Controls.Add(Me.PTOptionQuantGrid)
        Me.panelGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelGrid.Location = New System.Drawing.Point(0, 0)
        Me.panelGrid.Name = "Panel2"
        Me.panelGrid.Size = New System.Drawing.Size(623, 244)
        Me.panelGrid.TabIndex = 4
        '
        'PTOptionQuantGrid
        '
        Me.PTOptionQuantGrid.Location = New System.Drawing.Point(0, 0)
        Me.PTOptionQuantGrid.MainView = Me.PTOptionQuantGridView
        Me.PTOptionQuantGrid.Name = "PTOptionQuantGrid"
        Me.PTOptionQuantGrid.Size = New System.Drawing.Size(400, 200)
        Me.PTOptionQuantGrid.TabIndex = 0
        Me.PTOptionQuantGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PTOptionQuantGridView})
        '
        'PTOptionQuantGridView
        '
        Me.PTOptionQuantGridView.Appearance.BandPanel.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.PTOptionQuantGridView.Appearance.BandPanel.Options.UseFont = True
        Me.PTOptionQuantGridView.Appearance.HorzLine.BackColor = System.Drawing.Color.Black
        Me.PTOptionQuantGridView.Appearance.HorzLine.Options.UseBackColor = True
        Me.PTOptionQuantGridView.Appearance.Row.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.PTOptionQuantGridView.Appearance.Row.Options.UseFont = True
        Me.PTOptionQuantGridView.Appearance.VertLine.BackColor = System.Drawing.Color.Black
        Me.PTOptionQuantGridView.Appearance.VertLine.Options.UseBackColor = True
        Me.PTOptionQuantGridView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.PTOptionQuantGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        Me.PTOptionQuantGridView.GridControl = Me.PTOptionQuantGrid
        Me.PTOptionQuantGridView.Name = "PTOptionQuantGridView"
        Me.PTOptionQuantGridView.OptionsBehavior.Editable = False
        Me.PTOptionQuantGridView.OptionsCustomization.AllowFilter = False
        Me.PTOptionQuantGridView.OptionsCustomization.AllowGroup = False
        Me.PTOptionQuantGridView.OptionsCustomization.AllowQuickHideColumns = False
        Me.PTOptionQuantGridView.OptionsCustomization.AllowSort = False
        Me.PTOptionQuantGridView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.PTOptionQuantGridView.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.PTOptionQuantGridView.OptionsSelection.EnableAppearanceHideSelection = False
        Me.PTOptionQuantGridView.OptionsSelection.UseIndicatorForSelection = False
        Me.PTOptionQuantGridView.OptionsView.ShowColumnHeaders = False
        Me.PTOptionQuantGridView.OptionsView.ShowGroupPanel = False
        Me.PTOptionQuantGridView.OptionsView.ShowHorzLines = False
        Me.PTOptionQuantGridView.OptionsView.ShowIndicator = False
        Me.PTOptionQuantGridView.OptionsView.ShowVertLines = False
        Me.PTOptionQuantGridView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        '
        'PTFormOptionQuant
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(623, 259)
        Me.Controls.Add(Me.panelGrid)
        Me.Controls.Add(Me.panelFooter)
        Me.Name = "PTFormOptionQuant"
        Me.Text = "PTFormOptionQuant"
        Me.panelFooter.ResumeLayout(False)
        Me.panelFooter.PerformLayout()
        Me.panelGrid.ResumeLayout(False)
        CType(Me.PTOptionQuantGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PTOptionQuantGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
End Namespace
