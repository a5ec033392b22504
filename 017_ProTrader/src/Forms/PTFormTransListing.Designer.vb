Namespace Forms
Partial Public Class PTFormTransListing
    Inherits ProTrader.Forms.PTForm
#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Friend WithEvents PtGridDE As ProTrader.Controls.PTGridDE
    Friend WithEvents PtGridView As ProTrader.Controls.PTGridDEView

    Friend WithEvents Timer As System.Windows.Forms.Timer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PtGridDE = New ProTrader.Controls.PTGridDE()
        Me.PtGridView = New ProTrader.Controls.PTGridDEView()
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.PtGridDE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PtGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PtGridDE
        '
        Me.PtGridDE.Location = New System.Drawing.Point(24, 40)
        Me.PtGridDE.Name = "PtGridDE"
        Me.PtGridDE.Size = New System.Drawing.Size(200, 40)
        Me.PtGridDE.TabIndex = 2
        Me.PtGridDE.MainView = Me.PtGridView
        Me.PtGridView.GridControl = Me.PtGridDE
        '
        'PtGridView
        '
        Me.PtGridView.MouseOverColumnFieldName = ""
        Me.PtGridView.MouseOverRowHandle = -2147483648
        Me.PtGridView.Name = "PtGridView"
        Me.PtGridView.Resizing = False
        Me.PtGridView.SaveHeaderFont = Nothing
        Me.PtGridView.SaveRowFont = Nothing
        Me.PtGridView.ShowingPopup = False
        '
        'PTFormTransListing
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 230)
        Me.Controls.Add(Me.PtGridDE)
        Me.Name = "PTFormTransListing"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Trans Listing"
        CType(Me.PtGridDE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PtGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
