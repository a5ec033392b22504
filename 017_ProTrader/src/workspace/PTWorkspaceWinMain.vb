' Stores the main form's normal window rectangle and the visibility and position of its thirteen
' tool strips, one PTWorkspaceWinMainToolbar entry per strip, grouped in
' PTWorkspaceWinMainToolbars. SetFrom captures the live strips into the entries, and IsEqual
' compares each entry with its strip. CopyToCore restores visibility and, when every entry was
' present, positions and tab order. Initialize must have created the toolbar set before SetFrom or
' IsEqual run, and the set's own Initialize fills in any missing entries before they are read. An
' incomplete saved set makes CopyToCore keep the form's current positions and record them instead.
Imports ProTrader.Forms

Namespace workspace
    Public Class PTWorkspaceWinMain
        Inherits PTWorkspaceWindow

        ''' <summary>
        ''' Saved state of one tool strip; a fresh entry is visible at (0, 0).
        ''' </summary>
        Public Class PTWorkspaceWinMainToolbar
            Public visible As Boolean = True
            Public top As Integer = 0
            Public left As Integer

            Public Sub CopyTo(ByRef ptToolStrip As System.Windows.Forms.ToolStrip)
                ptToolStrip.Visible = visible
                ptToolStrip.Location = New System.Drawing.Point(left, top)
            End Sub

            ''' <summary>
            ''' Moves the strip without touching its visibility.
            ''' </summary>
            Public Sub CopyLocation(ByRef ptToolStrip As System.Windows.Forms.ToolStrip)
                ptToolStrip.Location = New System.Drawing.Point(left, top)
            End Sub

            ''' <summary>
            ''' Returns the stored position as a point without touching any strip.
            ''' </summary>
            Public Function GetLocation() As Drawing.Point
                GetLocation = New System.Drawing.Point(left, top)
            End Function

            ''' <summary>
            ''' Location.X and Location.Y become left and top, so CopyTo later puts the strip back
            ''' at the same point.
            ''' </summary>
            Public Sub SetFrom(ByRef ptToolStrip As System.Windows.Forms.ToolStrip)
                visible = ptToolStrip.Visible
                top = ptToolStrip.Location.Y
                left = ptToolStrip.Location.X
            End Sub

            ''' <summary>
            ''' Equal only when visibility and both coordinates match; any one difference returns
            ''' False at once.
            ''' </summary>
            Public Function IsEqual(ByRef ptToolStrip As System.Windows.Forms.ToolStrip) As Boolean
                If visible <> ptToolStrip.Visible Then Return False
                If top <> ptToolStrip.Location.Y Then Return False
                If left <> ptToolStrip.Location.X Then Return False

                Return True
            End Function
        End Class

        ''' <summary>
        ''' Orders toolbar entries by top, then by left, so entries read row by row. For example,
        ''' top 0, left 120 sorts before top 25, left 0, and equal top and left give 0. Both
        ''' arguments must be PTWorkspaceWinMainToolbar or the cast throws.
        ''' </summary>
        Private Class PTToolbarCompare
            Implements System.Collections.IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                If CType(x, PTWorkspaceWinMainToolbar).top > CType(y, PTWorkspaceWinMainToolbar).top Then Return 1
                If CType(x, PTWorkspaceWinMainToolbar).top < CType(y, PTWorkspaceWinMainToolbar).top Then Return -1

                If CType(x, PTWorkspaceWinMainToolbar).left > CType(y, PTWorkspaceWinMainToolbar).left Then Return 1
                If CType(x, PTWorkspaceWinMainToolbar).left < CType(y, PTWorkspaceWinMainToolbar).left Then Return -1

                Return 0

            End Function
        End Class

        ''' <summary>
        ''' The thirteen tool strip entries, plus a flag recording whether all of them were present
        ''' when Initialize last ran.
        ''' </summary>
        Public Class PTWorkspaceWinMainToolbars
            ''' <summary>
            ''' True only when Initialize found every entry already set; entries it has to create
            ''' leave it False.
            ''' </summary>
            Public bAllToolStripsAvailable As Boolean = False

            Public file As PTWorkspaceWinMainToolbar
            Public quotes As PTWorkspaceWinMainToolbar
            Public historical As PTWorkspaceWinMainToolbar
            Public dealer As PTWorkspaceWinMainToolbar
            Public dealfeed As PTWorkspaceWinMainToolbar
            Public settings As PTWorkspaceWinMainToolbar
            Public accounts As PTWorkspaceWinMainToolbar
            Public adjustments As PTWorkspaceWinMainToolbar
            Public reports As PTWorkspaceWinMainToolbar
            Public charts As PTWorkspaceWinMainToolbar
            Public tools As PTWorkspaceWinMainToolbar
            Public contractspec As PTWorkspaceWinMainToolbar
            Public orders As PTWorkspaceWinMainToolbar

            ''' <summary>
            ''' Checks each entry in turn, with the flag dropping to False at the first missing one,
            ''' then creates default entries for any that are missing. The flag reflects the state
            ''' before filling. A set loaded with only file gets False on the first call and twelve
            ''' defaults, while a second call on the same set finds all thirteen and gives True.
            ''' </summary>
            Public Sub Initialize()

                If file Is Nothing Then
                    bAllToolStripsAvailable = False
                Else
                    bAllToolStripsAvailable = True
                End If
                If bAllToolStripsAvailable AndAlso quotes Is Nothing Then bAllToolStripsAvailable = False
                If bAllToolStripsAvailable AndAlso historical Is Nothing Then bAllToolStripsAvailable = False
                If bAllToolStripsAvailable AndAlso dealer Is Nothing Then bAllToolStripsAvailable = False
                If bAllToolStripsAvailable AndAlso dealfeed Is Nothing Then bAllToolStripsAvailable = False
                If bAllToolStripsAvailable AndAlso settings Is Nothing Then bAllToolStripsAvailable = False
                If bAllToolStripsAvailable AndAlso accounts Is Nothing Then bAllToolStripsAvailable = False
                If bAllToolStripsAvailable AndAlso adjustments Is Nothing Then bAllToolStripsAvailable = False
                If bAllToolStripsAvailable AndAlso reports Is Nothing Then bAllToolStripsAvailable = False
                If bAllToolStripsAvailable AndAlso charts Is Nothing Then bAllToolStripsAvailable = False
                If bAllToolStripsAvailable AndAlso tools Is Nothing Then bAllToolStripsAvailable = False
                If bAllToolStripsAvailable AndAlso contractspec Is Nothing Then bAllToolStripsAvailable = False
                If bAllToolStripsAvailable AndAlso orders Is Nothing Then bAllToolStripsAvailable = False

                ' Missing entries get a default entry, so later code can read every field without
                ' a null check.
                If Not bAllToolStripsAvailable Then
                    If file Is Nothing Then file = New PTWorkspaceWinMainToolbar
                    If quotes Is Nothing Then quotes = New PTWorkspaceWinMainToolbar
                    If historical Is Nothing Then historical = New PTWorkspaceWinMainToolbar
                    If dealer Is Nothing Then dealer = New PTWorkspaceWinMainToolbar
                    If dealfeed Is Nothing Then dealfeed = New PTWorkspaceWinMainToolbar
                    If settings Is Nothing Then settings = New PTWorkspaceWinMainToolbar
                    If accounts Is Nothing Then accounts = New PTWorkspaceWinMainToolbar
                    If adjustments Is Nothing Then adjustments = New PTWorkspaceWinMainToolbar
                    If reports Is Nothing Then reports = New PTWorkspaceWinMainToolbar
                    If charts Is Nothing Then charts = New PTWorkspaceWinMainToolbar
                    If tools Is Nothing Then tools = New PTWorkspaceWinMainToolbar
                    If contractspec Is Nothing Then contractspec = New PTWorkspaceWinMainToolbar
                    If orders Is Nothing Then orders = New PTWorkspaceWinMainToolbar
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Nothing until Initialize creates it or a workspace supplies it; CopyToCore treats
        ''' Nothing as no saved toolbars.
        ''' </summary>
        Public toolBars As PTWorkspaceWinMainToolbars
        ''' <summary>
        ''' Passed straight to and from the form's normalWindowRect field.
        ''' </summary>
        Public normalWindowRect As System.Drawing.Rectangle

        ''' <summary>
        ''' Orders live strips by Location.Y, then Location.X, matching PTToolbarCompare's row
        ''' order; a strip at (200, 0) sorts before one at (0, 25).
        ''' </summary>
        Private Function CompareLocation(ByVal toolStrip1 As System.Windows.Forms.ToolStrip, ByVal toolStrip2 As System.Windows.Forms.ToolStrip) As Integer
            If toolStrip1.Location.Y.CompareTo(toolStrip2.Location.Y) = 0 Then
                Return toolStrip1.Location.X.CompareTo(toolStrip2.Location.X)
            Else
                Return toolStrip1.Location.Y.CompareTo(toolStrip2.Location.Y)
            End If
        End Function

        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)

            ' CType throws if the target is not a PTFormMain.
            Dim mainForm As PTFormMain = CType(target, PTFormMain)
            With mainForm

                .normalWindowRect = normalWindowRect

                ' With no saved toolbars, a default set is created and the strips are left exactly
                ' as the form has them.
                If toolBars Is Nothing Then
                    Initialize()
                    Exit Sub
                End If
                With toolBars
                    ' Filling missing entries first lets every visibility line below read its
                    ' entry; the flag set here then decides the branch that follows.
                    .Initialize()
                    mainForm.FileToolStrip.Visible = .file.visible
                    mainForm.QuotesToolStrip.Visible = .quotes.visible
                    mainForm.HistoryToolStrip.Visible = .historical.visible
                    mainForm.DealerToolStrip.Visible = .dealer.visible
                    mainForm.DealFlowToolStrip.Visible = .dealfeed.visible
                    mainForm.SettingsToolStrip.Visible = .settings.visible
                    mainForm.AccountsToolStrip.Visible = .accounts.visible
                    mainForm.AdjustmentsToolStrip.Visible = .adjustments.visible
                    mainForm.ReportsToolStrip.Visible = .reports.visible
                    mainForm.ChartsToolStrip.Visible = .charts.visible
                    mainForm.ToolsToolStrip.Visible = .tools.visible
                    mainForm.ContractSpecToolStrip.Visible = .contractspec.visible
                    mainForm.OrdersToolStrip.Visible = .orders.visible

                End With

                ' Positions are applied only when all thirteen entries existed before this
                ' Initialize, so default (0, 0) entries never move a strip.
                If toolBars.bAllToolStripsAvailable Then

                    With toolBars
                        .file.CopyTo(mainForm.FileToolStrip)
                        .quotes.CopyTo(mainForm.QuotesToolStrip)
                        .historical.CopyTo(mainForm.HistoryToolStrip)
                        .dealer.CopyTo(mainForm.DealerToolStrip)
                        .dealfeed.CopyTo(mainForm.DealFlowToolStrip)
                        .settings.CopyTo(mainForm.SettingsToolStrip)
                        .accounts.CopyTo(mainForm.AccountsToolStrip)
                        .adjustments.CopyTo(mainForm.AdjustmentsToolStrip)
                        .reports.CopyTo(mainForm.ReportsToolStrip)
                        .charts.CopyTo(mainForm.ChartsToolStrip)
                        .tools.CopyTo(mainForm.ToolsToolStrip)
                        .contractspec.CopyTo(mainForm.ContractSpecToolStrip)
                        .orders.CopyTo(mainForm.OrdersToolStrip)

                    End With

                    ' Set up the toolstrip tab order
                    Dim ts As New System.Collections.Generic.List(Of System.Windows.Forms.ToolStrip)
                    ts.Add(.FileToolStrip)
                    ts.Add(.QuotesToolStrip)
                    ts.Add(.HistoryToolStrip)
                    ts.Add(.DealerToolStrip)
                    ts.Add(.DealFlowToolStrip)
                    ts.Add(.SettingsToolStrip)
                    ts.Add(.AccountsToolStrip)
                    ts.Add(.AdjustmentsToolStrip)
                    ts.Add(.ReportsToolStrip)
                    ts.Add(.ChartsToolStrip)
                    ts.Add(.ToolsToolStrip)
                    ts.Add(.ContractSpecToolStrip)
                    ts.Add(.OrdersToolStrip)

                    ' This runs after the CopyTo calls so the sort sees the restored locations.
                    ' TabIndex then follows rows: the top row gets the lowest indexes, left to
                    ' right, then the next row.
                    ts.Sort(AddressOf CompareLocation)
                    For I As Integer = 0 To ts.Count - 1
                        ts(I).TabIndex = I
                    Next
                    ' The list only serves the sort; clearing it drops the references without
                    ' affecting the strips.
                    ts.Clear()

                Else

                    With toolBars
                        ' With an incomplete saved set, the form's current strip locations replace
                        ' the entries, and visibility is read back from the strips just set.
                        .file.SetFrom(mainForm.FileToolStrip)
                        .quotes.SetFrom(mainForm.QuotesToolStrip)
                        .historical.SetFrom(mainForm.HistoryToolStrip)
                        .dealer.SetFrom(mainForm.DealerToolStrip)
                        .dealfeed.SetFrom(mainForm.DealFlowToolStrip)
                        .settings.SetFrom(mainForm.SettingsToolStrip)
                        .accounts.SetFrom(mainForm.AccountsToolStrip)
                        .adjustments.SetFrom(mainForm.AdjustmentsToolStrip)
                        .reports.SetFrom(mainForm.ReportsToolStrip)
                        .charts.SetFrom(mainForm.ChartsToolStrip)
                        .tools.SetFrom(mainForm.ToolsToolStrip)
                        .contractspec.SetFrom(mainForm.ContractSpecToolStrip)
                        .orders.SetFrom(mainForm.OrdersToolStrip)

                    End With
                End If
            End With
        End Sub

        ''' <summary>
        ''' toolBars must already exist, since its Initialize is called without a null check; the
        ''' outer Initialize creates it.
        ''' </summary>
        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)

            Dim mainForm As PTFormMain = DirectCast(source, PTFormMain)
            With mainForm
                normalWindowRect = .normalWindowRect
                With toolBars
                    ' Creates any missing entries so each SetFrom below has an entry to write
                    ' into.
                    .Initialize()
                    .file.SetFrom(mainForm.FileToolStrip)
                    .quotes.SetFrom(mainForm.QuotesToolStrip)
                    .historical.SetFrom(mainForm.HistoryToolStrip)
                    .dealer.SetFrom(mainForm.DealerToolStrip)
                    .dealfeed.SetFrom(mainForm.DealFlowToolStrip)
                    .settings.SetFrom(mainForm.SettingsToolStrip)
                    .accounts.SetFrom(mainForm.AccountsToolStrip)
                    .adjustments.SetFrom(mainForm.AdjustmentsToolStrip)
                    .reports.SetFrom(mainForm.ReportsToolStrip)
                    .charts.SetFrom(mainForm.ChartsToolStrip)
                    .tools.SetFrom(mainForm.ToolsToolStrip)
                    .contractspec.SetFrom(mainForm.ContractSpecToolStrip)
                    .orders.SetFrom(mainForm.OrdersToolStrip)

                End With
            End With

        End Sub

        ''' <summary>
        ''' Compares every strip's visibility and location with its entry, returning False at the
        ''' first mismatch; normalWindowRect plays no part. toolBars and all its entries must
        ''' already exist.
        ''' </summary>
        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            If Not MyBase.IsEqual(source) Then Return False

            Dim mainForm As PTFormMain = DirectCast(source, PTFormMain)
            With mainForm
                With toolBars
                    If Not .file.IsEqual(mainForm.FileToolStrip) Then Return False
                    If Not .quotes.IsEqual(mainForm.QuotesToolStrip) Then Return False
                    If Not .historical.IsEqual(mainForm.HistoryToolStrip) Then Return False
                    If Not .dealer.IsEqual(mainForm.DealerToolStrip) Then Return False
                    If Not .dealfeed.IsEqual(mainForm.DealFlowToolStrip) Then Return False
                    If Not .settings.IsEqual(mainForm.SettingsToolStrip) Then Return False
                    If Not .accounts.IsEqual(mainForm.AccountsToolStrip) Then Return False
                    If Not .adjustments.IsEqual(mainForm.AdjustmentsToolStrip) Then Return False
                    If Not .reports.IsEqual(mainForm.ReportsToolStrip) Then Return False
                    If Not .charts.IsEqual(mainForm.ChartsToolStrip) Then Return False
                    If Not .tools.IsEqual(mainForm.ToolsToolStrip) Then Return False
                    If Not .contractspec.IsEqual(mainForm.ContractSpecToolStrip) Then Return False
                    If Not .orders.IsEqual(mainForm.OrdersToolStrip) Then Return False

                End With
            End With

            Return True
        End Function

        ''' <summary>
        ''' Creates the toolbar set only when none exists; a new set leaves Initialize with its flag
        ''' False and thirteen default entries.
        ''' </summary>
        Public Sub Initialize()
            If toolBars Is Nothing Then
                toolBars = New PTWorkspaceWinMainToolbars
                toolBars.Initialize()
            End If
        End Sub

    End Class
End Namespace
