Namespace Forms
Partial Class PTFormCashQuoteGrid
	Inherits PTFormPrices
	
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
			
			If Not PTQuoteGrid Is Nothing AndAlso Not PTQuoteGrid.IsDisposed Then
				PTQuoteGrid.Dispose()
				PTQuoteGrid = Nothing
			End If
			
		End If
		MyBase.Dispose(disposing)
	End Sub
	
	Friend WithEvents PTQuoteGrid As ProTrader.Controls.PTGridDE
	Friend WithEvents PTQuoteGridView As ProTrader.Controls.PTGridDEView
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PTQuoteGrid = New ProTrader.Controls.PTGridDE()
        Me.PTQuoteGridView = New ProTrader.Controls.PTGridDEView()
        CType(Me.PTQuoteGrid,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.PTQuoteGridView,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'PTQuoteGrid
        '
        Me.PTQuoteGrid.AllowColumnAutoSize = true
        Me.PTQuoteGrid.Location = New System.Drawing.Point(12, 29)
        Me.PTQuoteGrid.MainView = Me.PTQuoteGridView
        Me.PTQuoteGrid.Name = "PTQuoteGrid"
        Me.PTQuoteGrid.Size = New System.Drawing.Size(400, 200)
        Me.PTQuoteGrid.TabIndex = 1
        Me.PTQuoteGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PTQuoteGridView})
        Me.PTQuoteGrid.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'PTQuoteGridView
        '
        Me.PTQuoteGridView.Appearance.BandPanel.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.PTQuoteGridView.Appearance.BandPanel.Options.UseFont = true
        Me.PTQuoteGridView.Appearance.HorzLine.BackColor = System.Drawing.Color.Black
        Me.PTQuoteGridView.Appearance.HorzLine.Options.UseBackColor = true
        Me.PTQuoteGridView.Appearance.Row.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.PTQuoteGridView.Appearance.Row.Options.UseFont = true
        Me.PTQuoteGridView.Appearance.VertLine.BackColor = System.Drawing.Color.Black
        Me.PTQuoteGridView.Appearance.VertLine.Options.UseBackColor = true
        Me.PTQuoteGridView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PTQuoteGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        Me.PTQuoteGridView.GridControl = Me.PTQuoteGrid
        Me.PTQuoteGridView.Name = "PTQuoteGridView"
        Me.PTQuoteGridView.OptionsBehavior.Editable = true
        Me.PTQuoteGridView.OptionsCustomization.AllowFilter = false
        Me.PTQuoteGridView.OptionsCustomization.AllowGroup = false
        Me.PTQuoteGridView.OptionsCustomization.AllowQuickHideColumns = false
        Me.PTQuoteGridView.OptionsCustomization.AllowSort = false
        Me.PTQuoteGridView.OptionsSelection.EnableAppearanceFocusedCell = false
        Me.PTQuoteGridView.OptionsSelection.EnableAppearanceFocusedRow = false
        Me.PTQuoteGridView.OptionsSelection.EnableAppearanceHideSelection = false
        Me.PTQuoteGridView.OptionsSelection.UseIndicatorForSelection = false
        Me.PTQuoteGridView.OptionsView.ShowColumnHeaders = false
        Me.PTQuoteGridView.OptionsView.ShowGroupPanel = false
        Me.PTQuoteGridView.OptionsView.ShowHorzLines = false
        Me.PTQuoteGridView.OptionsView.ShowIndicator = false
        Me.PTQuoteGridView.OptionsView.ShowVertLines = false
        Me.PTQuoteGridView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        '
        'PTFormCashQuoteGrid
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.PTQuoteGrid)
        Me.Name = "PTFormCashQuoteGrid"
        CType(Me.PTQuoteGrid,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.PTQuoteGridView,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)

End Sub
	
End Class
End Namespace
