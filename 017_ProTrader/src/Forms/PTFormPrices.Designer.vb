Option Strict Off
Option Explicit On

Namespace Forms

Partial Class PTFormPrices
    Inherits ProTrader.Forms.PTForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            If mHandleConfigurationEvents AndAlso Main.ptApplication IsNot Nothing Then
                RemoveHandler Main.ptApplication.OnConfigurationUpdate, AddressOf OnConfigurationUpdate
                RemoveHandler Main.ptApplication.OnApplicationUpdateSettings, AddressOf OnPricesSettingsUpdate
            End If

            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'PTFormPrices
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Name = "PTFormPrices"
        Me.Text = "PTFormPrices"

    End Sub

End Class
End Namespace
