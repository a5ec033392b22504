' Every constructor of this abstract accounts-grid form chains to the two-flag overload, which
' hands both flags to the base form and then calls InitializeComponent.
Namespace Forms
    Partial Public MustInherit Class PTFormAccountsGrid

        Public Sub New()
            ' Defaults to not loaded by a workspace and dockable.
            MyClass.New(False, True)
        End Sub

        Public Sub New(ByVal dockableWindow As Boolean)
            MyClass.New(False, dockableWindow)
        End Sub

        Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
            MyBase.New(LoadedByWorkspace, dockableWindow)
            Me.InitializeComponent()
        End Sub

    End Class
End Namespace
