Namespace Forms
Partial Class PTFormBTPages
    Inherits PTForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents ptWebBrowser As Microsoft.Web.WebView2.WinForms.WebView2

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTFormBTPages))
        Me.ptWebBrowser = New Microsoft.Web.WebView2.WinForms.WebView2()
        CType(Me.ptWebBrowser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ptWebBrowser
        '
        Me.ptWebBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ptWebBrowser.Enabled = True
        Me.ptWebBrowser.Location = New System.Drawing.Point(0, 0)
        Me.ptWebBrowser.Size = New System.Drawing.Size(760, 637)
        Me.ptWebBrowser.TabIndex = 1
        '
        'PTFormBTPages
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(760, 637)
        Me.Controls.Add(Me.ptWebBrowser)
        Me.Name = "PTFormBTPages"
        Me.NormalLocation = New System.Drawing.Point(15, 15)
        Me.NormalSize = New System.Drawing.Size(768, 677)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "bt"
        CType(Me.ptWebBrowser, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
