Namespace Forms
''' <summary>
''' Keeps the top filter panel at its designed height, plus the system scrollbar height while a
''' horizontal scrollbar shows.
''' </summary>
Public MustInherit Class PTFormFilterDetail
    Inherits PTFormPrices

    Private mPanelFilterHeight As Integer
    Private mPanelFilter As Panel

    Private mFormActivated As Boolean = False

    ''' <summary>
    ''' Creates a <see cref="PTFormFilterDetail" /> instance using the default height and width.
    ''' </summary>
    Public Sub New()
        MyClass.New(False, True)
    End Sub

    ''' <summary>
    ''' Creates a PTFormFilterDetail instance using the default height and width
    ''' </summary>
    ''' <param name="dockableWindow"></param>
    Public Sub New(ByVal dockableWindow As Boolean)
        MyClass.New(False, dockableWindow)
    End Sub


    ''' <summary>
    ''' Creates a <see cref="PTFormFilterDetail" /> instance.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, False)

        ' This call is required by the Windows Form Designer.
        Category = workspace.FxbCategory.Blotter
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

 
    Private Sub PTFormFilterDetail_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' Zero until OnLoadCore runs, so earlier resizes skip the panel, which is still Nothing
        ' then.
        If mPanelFilterHeight <> 0 Then
            If mPanelFilter.HorizontalScroll.Visible Then
                Dim scrollbarHeight As Integer = SystemInformation.HorizontalScrollBarHeight
                ' E.g. designed height 40 and scrollbar 17 give 57; assigning only on change
                ' avoids extra layout passes.
                If mPanelFilter.Height <> (mPanelFilterHeight + scrollbarHeight) Then
                    mPanelFilter.Height = mPanelFilterHeight + scrollbarHeight
                End If
            Else
                If mPanelFilter.Height <> mPanelFilterHeight Then
                    mPanelFilter.Height = mPanelFilterHeight
                End If
            End If
        End If
    End Sub

  
    Protected Overrides Sub OnLoadCore()
        For Each ctrl As Control In Controls
            ' The first Panel in Controls order that is named PanelFilter or docked to the top
            ' wins.
            If (TypeOf (ctrl) Is Panel) AndAlso (ctrl.Name = "PanelFilter" Or ctrl.Dock = DockStyle.Top) Then
                mPanelFilter = CType(ctrl, Panel)
                Exit For
            End If
        Next

        If mPanelFilter Is Nothing Then
            Throw New Exception(Name & " requires a panel with the name 'PanelFilter' or one docked to the top")
        End If

        ' The designed height becomes the baseline for every later resize.
        mPanelFilterHeight = mPanelFilter.Height
    End Sub

    Private Sub PTFormFilterDetail_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible = True Then
            PTFormFilterDetail_Resize(Me, Nothing)
        End If
    End Sub
End Class
End Namespace
