Namespace Forms
    Partial Public MustInherit Class PTFormAccountsGrid
        Inherits PTFormFilterDetail

        'Form 覆寫 Dispose 以清除元件清單。
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Windows Form 設計工具所需的
        Private components As System.ComponentModel.IContainer

        '注意: 以下為 Windows Form 設計工具所需的程序
        '可以使用 Windows Form 設計工具進行修改。
        '請不要使用程式碼編輯器進行修改。
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'PTFormAccountsGrid
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(324, 266)
            Me.Name = "PTFormAccountsGrid"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "AccountsGrid"
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
