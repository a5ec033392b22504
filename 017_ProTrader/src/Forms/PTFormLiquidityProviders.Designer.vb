Option Explicit On 
Option Strict Off
Imports ProTrader.Main

Namespace Forms
Partial Class PTFormLiquidityProviders
    Inherits PTForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        RemoveHandler ptApplication.OnLPConfigurationUpdate, AddressOf LiquidityProvider_OnRouteUpdate
        If (disposing) Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents PanelGrid As System.Windows.Forms.Panel
    Friend WithEvents PtGridDE As ProTrader.Controls.PTGridDE
    Friend WithEvents PtGridView As ProTrader.Controls.PTGridDEView
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PanelGrid = New System.Windows.Forms.Panel()
        Me.PtGridDE = New ProTrader.Controls.PTGridDE(Me.components)
        Me.PtGridView = New ProTrader.Controls.PTGridDEView()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelGrid.SuspendLayout()
        CType(Me.PtGridDE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PtGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelGrid
        '
        Me.PanelGrid.Controls.Add(Me.PtGridDE)
        Me.PanelGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelGrid.Location = New System.Drawing.Point(0, 0)
        Me.PanelGrid.Name = "PanelGrid"
        Me.PanelGrid.Size = New System.Drawing.Size(408, 118)
        Me.PanelGrid.TabIndex = 3
        '
        'PtGridDE
        '
        Me.PtGridDE.AllowColumnAutoSize = False
        Me.PtGridDE.Location = New System.Drawing.Point(40, 0)
        Me.PtGridDE.MainView = Me.PtGridView
        Me.PtGridDE.Name = "PtGridDE"
        Me.PtGridDE.Size = New System.Drawing.Size(150, 64)
        Me.PtGridDE.TabIndex = 1
        Me.PtGridDE.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PtGridView})
        '
        'PtGridView
        '
        Me.PtGridView.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PtGridView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.None
        Me.PtGridView.GridControl = Me.PtGridDE
        Me.PtGridView.MouseOverColumnFieldName = ""
        Me.PtGridView.MouseOverRowHandle = -2147483648
        Me.PtGridView.Name = "PtGridView"
        Me.PtGridView.Resizing = False
        Me.PtGridView.SaveEmptyBackColor = Nothing
        Me.PtGridView.SaveHeaderFont = Nothing
        Me.PtGridView.SaveRowFont = Nothing
        Me.PtGridView.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.PtGridView.ShowingPopup = False
        Me.PtGridView.VScrollBarChanged = False
        '
        'PTFormLiquidityProviders
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(408, 118)
        Me.Controls.Add(Me.PanelGrid)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.MinimumSize = New System.Drawing.Size(280, 0)
        Me.Name = "PTFormLiquidityProviders"
        Me.Text = "Routes"
        Me.PanelGrid.ResumeLayout(False)
        CType(Me.PtGridDE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PtGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
