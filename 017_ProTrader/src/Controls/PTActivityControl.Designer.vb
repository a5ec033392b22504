Namespace Controls
Partial Class PTActivityControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list and to end the animation
    'thread, a foreground thread that would otherwise go on with the disposed control.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso mThread.IsAlive Then StopAnimation()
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'PTActivityControl
        '
        Me.Name = "PTActivityControl"
        Me.Size = New System.Drawing.Size(104, 96)

    End Sub
End Class
End Namespace
