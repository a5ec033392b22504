Namespace Controls
Partial Class PTWaitButton
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then Me.WaitControl.Dispose()
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Button As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents WaitControl As EvtaTro.Tools.Common.UI.DevEx.Controls.WaitingControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTWaitButton))
        Me.Button = New System.Windows.Forms.Button()
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.WaitControl = New EvtaTro.Tools.Common.UI.DevEx.Controls.WaitingControl()
        Me.SuspendLayout()
        '
        'Button
        '
        Me.Button.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Button.Location = New System.Drawing.Point(0, 0)
        Me.Button.Name = "Button"
        Me.Button.Size = New System.Drawing.Size(86, 23)
        Me.Button.TabIndex = 0
        Me.Button.Text = "Button1"
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList.Images.SetKeyName(0, "wait1.ico")
        Me.ImageList.Images.SetKeyName(1, "wait2.ico")
        Me.ImageList.Images.SetKeyName(2, "wait3.ico")
        Me.ImageList.Images.SetKeyName(3, "wait4.ico")
        Me.ImageList.Images.SetKeyName(4, "wait5.ico")
        Me.ImageList.Images.SetKeyName(5, "wait6.ico")
        Me.ImageList.Images.SetKeyName(6, "wait7.ico")
        Me.ImageList.Images.SetKeyName(7, "wait8.ico")
        '
        'WaitControl
        '
        Me.WaitControl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WaitControl.BackColor = System.Drawing.SystemColors.Control
        Me.WaitControl.imgList = Nothing
        Me.WaitControl.Location = New System.Drawing.Point(91, 3)
        Me.WaitControl.Name = "WaitControl"
        Me.WaitControl.OwningForm = ""
        Me.WaitControl.refreshRate = 300
        Me.WaitControl.Size = New System.Drawing.Size(16, 16)
        Me.WaitControl.TabIndex = 1
        '
        'PTWaitButton
        '
        Me.Controls.Add(Me.WaitControl)
        Me.Controls.Add(Me.Button)
        Me.Name = "PTWaitButton"
        Me.Size = New System.Drawing.Size(110, 23)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
