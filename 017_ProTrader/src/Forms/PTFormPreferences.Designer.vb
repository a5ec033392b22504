Namespace Forms
Partial Class PTFormPreferences
    Inherits PTForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If

            If mWorkspace IsNot Nothing Then
                RemoveHandler mWorkspace.OnLanguageUpdate, AddressOf UpdateLanguage
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents SplitterVertical As System.Windows.Forms.Splitter
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents TreeView As System.Windows.Forms.TreeView
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonApply As System.Windows.Forms.Button
    Friend WithEvents ButtonReload As System.Windows.Forms.Button
    Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PTFormPreferences))
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonApply = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonReload = New System.Windows.Forms.Button()
        Me.PanelLeft = New System.Windows.Forms.Panel()
        Me.TreeView = New System.Windows.Forms.TreeView()
        Me.PanelRight = New System.Windows.Forms.Panel()
        Me.SplitterVertical = New System.Windows.Forms.Splitter()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout
        Me.PanelLeft.SuspendLayout
        Me.SuspendLayout
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonApply)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Controls.Add(Me.ButtonReload)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 237)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(812, 56)
        Me.PanelBottom.TabIndex = 1
        '
        'ButtonReload
        '
        Me.ButtonReload.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ButtonReload.Location = New System.Drawing.Point(720, 16)
        Me.ButtonReload.Name = "ButtonReload"
        Me.ButtonReload.Size = New System.Drawing.Size(75, 23)
        Me.ButtonReload.TabIndex = 5
        Me.ButtonReload.Text = "reload"
        '
        'ButtonApply
        '
        Me.ButtonApply.Location = New System.Drawing.Point(224, 16)
        Me.ButtonApply.Name = "ButtonApply"
        Me.ButtonApply.Size = New System.Drawing.Size(75, 23)
        Me.ButtonApply.TabIndex = 4
        Me.ButtonApply.Text = "apply"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(124, 16)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Button2"
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(24, 16)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "Button1"
        '
        'PanelLeft
        '
        Me.PanelLeft.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelLeft.Controls.Add(Me.TreeView)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(236, 237)
        Me.PanelLeft.TabIndex = 2
        '
        'TreeView
        '
        Me.TreeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TreeView.HideSelection = false
        Me.TreeView.Location = New System.Drawing.Point(8, 8)
        Me.TreeView.Name = "TreeView"
        Me.TreeView.Size = New System.Drawing.Size(214, 219)
        Me.TreeView.TabIndex = 0
        '
        'PanelRight
        '
        Me.PanelRight.AutoScroll = true
        Me.PanelRight.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(236, 0)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(576, 237)
        Me.PanelRight.TabIndex = 3
        '
        'SplitterVertical
        '
        Me.SplitterVertical.BackColor = System.Drawing.SystemColors.Control
        Me.SplitterVertical.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitterVertical.Location = New System.Drawing.Point(236, 0)
        Me.SplitterVertical.Name = "SplitterVertical"
        Me.SplitterVertical.Size = New System.Drawing.Size(6, 237)
        Me.SplitterVertical.TabIndex = 4
        Me.SplitterVertical.TabStop = false
        '
        'ImageList16
        '
        Me.ImageList16.ImageStream = CType(resources.GetObject("ImageList16.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList16.Images.SetKeyName(0, "")
        Me.ImageList16.Images.SetKeyName(1, "")
        '
        'PTFormPreferences
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(812, 293)
        Me.Controls.Add(Me.SplitterVertical)
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.PanelLeft)
        Me.Controls.Add(Me.PanelBottom)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "PTFormPreferences"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.PanelBottom.ResumeLayout(false)
        Me.PanelLeft.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub

End Class
End Namespace
