Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PTFormGroupOrder
    Inherits PTFormOrder

    Friend WithEvents TextBoxCommissionbb As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents gbGrid As System.Windows.Forms.GroupBox
    Friend WithEvents PtGridDE As ProTrader.Controls.PTGridDE
    Friend WithEvents PtGridView As ProTrader.Controls.PTGridDEView

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.gbGrid = New System.Windows.Forms.GroupBox
        Me.PtGridDE = New ProTrader.Controls.PTGridDE(Me.components)
        Me.PtGridView = New ProTrader.Controls.PTGridDEView
        Me.PanelParam.SuspendLayout()
        Me.gbGrid.SuspendLayout()
        CType(Me.PtGridDE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PtGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelParam
        '
        Me.PanelParam.Controls.Add(Me.gbGrid)
        Me.PanelParam.Size = New System.Drawing.Size(1056, 384)
        Me.PanelParam.Controls.SetChildIndex(Me.gbGrid, 0)
        '
        'PanelAccount
        '
        Me.PanelAccount.Size = New System.Drawing.Size(1056, 8)
        Me.PanelAccount.Visible = False
        '
        'gbGrid
        '
        Me.gbGrid.Controls.Add(Me.PtGridDE)
        Me.gbGrid.Location = New System.Drawing.Point(383, 7)
        Me.gbGrid.Name = "gbGrid"
        Me.gbGrid.Size = New System.Drawing.Size(666, 336)
        Me.gbGrid.TabIndex = 54
        Me.gbGrid.TabStop = False
        '
        'PtGridDE
        '
        Me.PtGridDE.AllowColumnAutoSize = False
        Me.PtGridDE.Location = New System.Drawing.Point(44, 103)
        Me.PtGridDE.MainView = Me.PtGridView
        Me.PtGridDE.Name = "PtGridDE"
        Me.PtGridDE.Size = New System.Drawing.Size(450, 166)
        Me.PtGridDE.TabIndex = 54
        Me.PtGridDE.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PtGridView})
        '
        'PtGridView
        '
        Me.PtGridView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.PtGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.PtGridView.GridControl = Me.PtGridDE
        Me.PtGridView.MouseOverColumnFieldName = ""
        Me.PtGridView.MouseOverRowHandle = Integer.MinValue
        Me.PtGridView.Name = "PtGridView"
        Me.PtGridView.Resizing = False
        Me.PtGridView.SaveEmptyBackColor = Nothing
        Me.PtGridView.SaveHeaderFont = Nothing
        Me.PtGridView.SaveRowFont = Nothing
        Me.PtGridView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.PtGridView.ShowingPopup = False
        Me.PtGridView.VScrollBarChanged = False
        '
        'PTFormGroupOrder
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1056, 392)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "PTFormGroupOrder"
        Me.NormalLocation = New System.Drawing.Point(15, 15)
        Me.NormalSize = New System.Drawing.Size(856, 468)
        Me.Text = "PTFormGroupOrder"
        Me.PanelParam.ResumeLayout(False)
        Me.gbGrid.ResumeLayout(False)
        CType(Me.PtGridDE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PtGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
