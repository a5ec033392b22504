#Region "Imports..."
Imports ProTrader.Common
Imports ProTrader.Config
Imports System.Reflection

Imports ProTrader.Util
Imports ProTrader.Controls

#End Region

Namespace Forms
Public Class PTFormAbout
    Inherits PTForm

#Region "Member Variables"

    ''' <summary>
    ''' A single instance, re-initialized and reassigned to the grid each time SetGridStyle runs.
    ''' </summary>
    Private mGridStyle As New workspace.PTGridStyle ' reference to borrow workspace style
    ''' <summary>
    ''' Starts True so the first activation loads the grid; the handler's Finally clears it, so
    ''' later activations do nothing.
    ''' </summary>
    Private mInitializeGrid As Boolean = True ' indicates whether to reload the data

#End Region

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)
        InitializeComponent()

        ' FB-2532 listen to worksapce language changes
        If Not Main.workspace Is Nothing Then
            ' Subscribed only when a workspace exists; without one the texts are set once, on
            ' load.
            AddHandler Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If

        ' Runs after InitializeComponent because it assigns to gridReferences, which must already
        ' exist.
        SetGridStyle()
    End Sub

#End Region

#Region "Attributes"

    Protected Overrides ReadOnly Property DefaultTitle() As System.String

        Get
            Return mStrings.AboutTitle(Main.ptApplication.ApplicationName)
        End Get

    End Property

#End Region

#Region "Style Initialization"

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        ' Runs after the base update so the white rows and the disabled maximize and minimize
        ' boxes are applied again on every style refresh.
        SetGridStyle()
    End Sub

    Private Sub SetGridStyle()
        ' borrow grid style from workspace
        mGridStyle.Initialize()
        ' All four odd/even top/bottom colors are white, so no alternating row banding shows.
        mGridStyle.backColorOddRowTop.SetFrom(System.Drawing.Color.White)
        mGridStyle.backColorOddRowBottom.SetFrom(System.Drawing.Color.White)
        mGridStyle.backColorEvenRowTop.SetFrom(System.Drawing.Color.White)
        mGridStyle.backColorEvenRowBottom.SetFrom(System.Drawing.Color.White)
        gridReferences.Style = mGridStyle

        MaximizeBox = False
        MinimizeBox = False
    End Sub

#End Region

#Region "Control Initialization"

    Private Sub InitializeReferences()
        Dim module_ As [ProcessModule]
        Dim modules As ProcessModuleCollection
        Dim iii As Integer
        Dim row_loaded_ As Integer
        Dim row_ As Controls.PTGridRow

        ' set column defs and attributes
        gridReferences.CreateDataColumn("col.file", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near)
        gridReferences.CreateDataColumn("col.version", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near)
        gridReferences.CreateDataColumn("col.full.path", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near)
        ' The layout is created after all three columns are defined.
        gridReferences.CreateLayout(DockStyle.None, DevExpress.Utils.WordWrap.Wrap)

        ' Load assembly information
        gridReferences.BeginDataUpdate()
        Dim processData As New System.Diagnostics.Process
        ' Modules covers every module loaded by the process, native DLLs as well as managed
        ' assemblies, plus the executable itself.
        modules = Process.GetCurrentProcess.Modules
        row_loaded_ = 0
        For iii = 0 To modules.Count - 1
            module_ = modules.Item(iii)
            row_ = New ProTrader.Controls.PTGridRow
            row_.Item("col.file") = module_.ModuleName
            row_.Item("col.version") = module_.FileVersionInfo.FileVersion
            row_.Item("col.full.path") = module_.FileVersionInfo.FileName
            gridReferences.AddData(row_)
            row_loaded_ = row_loaded_ + 1
        Next iii
        ' Closing the batch after the loop lets the grid refresh once rather than once per added
        ' row.
        gridReferences.EndDataUpdate()
        gridReferences.Columns("col.file").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending

        PTAboutGrid.ForceInitialize()

        ' prevent scroll right and down
        gridReferences.TopRowIndex = 0

        ' Fitted after ForceInitialize so column widths reflect the loaded rows.
        gridReferences.BestFitColumns()

    End Sub

#End Region

#Region "Overrides"

    Protected Overrides Sub OnLoadCore()
        SetLanguage()

        ' ensure no icon is on the title bar
        Me.Icon = Nothing
        mFormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog

        Dim asm As AssemblyName = System.Reflection.Assembly.GetExecutingAssembly.GetName
        LabelVersion.Text = mStrings.GetValue("lbl.about.version") & " " & asm.Version.ToString

    End Sub

#End Region

#Region "Events"

    Private Sub ButtonCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCopy.Click
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Dim lines As String = (LabelProduct.Text & Chr(13) & Chr(10)) & (LabelVersion.Text & Chr(13) & Chr(10)) _
                & (LabelCopyright.Text & Chr(13) & Chr(10)) & (LabelReferences.Text & Chr(13) & Chr(10))

            Dim i As Integer
            For i = 0 To gridReferences.RowCount - 1
                Dim row As System.Data.DataRowView = gridReferences.GetRow(i)
                lines += ("   " & CStr(row(0)) & ", " & CStr(row(1)) & ", " & CStr(row(2)) & Chr(13) & Chr(10))
            Next i

            Clipboard.SetDataObject(lines)
        Catch ex As Exception
            ' Resets the cursor before the message box appears; Finally resets it again either
            ' way.
            Me.Cursor = System.Windows.Forms.Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub PTFormAbout_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If mInitializeGrid Then
            ' A Static local keeps its value across calls for this form instance, so
            ' InitializeReferences runs at most once per form.
            Static loaded As Boolean = False
            Try

                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

                ButtonCopy.Enabled = False
                ' Repaints so the disabled Copy button and wait cursor show before the load blocks
                ' the UI thread.
                Me.Refresh()
                If Not loaded Then
                    InitializeReferences()
                End If
                loaded = True
                ButtonCopy.Enabled = True
                mInitializeGrid = True
                Me.Refresh()
            Catch ex As Exception
                Me.Cursor = System.Windows.Forms.Cursors.Default
                mMsgBox.ErrorMsg(ex)
            Finally
                ' Runs on success and on failure, so a failed load is not retried on later
                ' activations.
                mInitializeGrid = False
                Me.Cursor = System.Windows.Forms.Cursors.Default
            End Try
        End If
    End Sub

#End Region

#Region "Methods"

    Public Overrides Sub UpdateLanguage()
        SetLanguage()

        ' Localized texts are set before the base language update runs.
        MyBase.UpdateLanguage()
    End Sub

    Private Sub SetLanguage()
        LabelProduct.Text = Main.ptApplication.ApplicationName
        LabelCopyright.Text = Main.ptApplication.Copyright
        LabelReferences.Text = mStrings.GetValue("lbl.about.references")
        ButtonOK.Text = mStrings.GetValue("button.ok")
        ButtonCopy.Text = mStrings.GetValue("button.copy")
    End Sub

#End Region

End Class
End Namespace
