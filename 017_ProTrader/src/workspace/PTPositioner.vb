' Places forms into a Telerik RadDock workspace according to a category taken from each form.
' DisplayForm first tries to dock into a visible tab strip that already holds forms of the same
' category. Failing that, it runs the per-category docking function built in the constructor, and
' as a last resort floats the form in a tool window. The chosen dock window is recorded in the
' form's FormSettings tag.
Imports System.Windows.Forms
Imports Telerik.WinControls
Imports Telerik.WinControls.UI.Docking
Imports ProTrader.Controls

Namespace workspace

    Public Class PTPositioner
        Implements IPTPositioner

        Dim radDock As RadDock

        ''' <summary>
        ''' DisplayForm reads this with the indexer, so any category it is asked for must have an
        ''' entry here or the lookup throws KeyNotFoundException.
        ''' </summary>
        Dim dockingFunctions As IDictionary(Of FxbCategory, Func(Of Form, DockWindow))

        Public Sub New(dock As RadDock)
            radDock = dock
            dockingFunctions = New Dictionary(Of FxbCategory, Func(Of Form, DockWindow))
            dockingFunctions.Add(FxbCategory.Unknown, Function(form As Form) FloatWindow(form))
            dockingFunctions.Add(FxbCategory.Blotter, Function(form As Form) radDock.DockControl(form, DockPosition.Bottom))
            dockingFunctions.Add(FxbCategory.Chart, Function(form As Form) radDock.DockControl(form, DockPosition.Right))
            dockingFunctions.Add(FxbCategory.Quote, Function(form As Form) radDock.DockControl(form, DockPosition.Top))
            dockingFunctions.Add(FxbCategory.Tool, Function(form As Form) DockAndAutoHide(form, DockPosition.Right))
            dockingFunctions.Add(FxbCategory.Trading, Function(form As Form) radDock.DockControl(form, DockPosition.Right))
        End Sub

        ''' <summary>
        ''' Runs the default setup first, then replaces or adds one entry per key in overrides;
        ''' Nothing or an empty dictionary leaves the defaults unchanged.
        ''' </summary>
        Public Sub New(dock As RadDock, [overrides] As IDictionary(Of FxbCategory, Func(Of Form, DockWindow)))
            Me.New(dock)
            If [overrides] IsNot Nothing AndAlso [overrides].Count > 0 Then
                For Each key In [overrides].Keys
                    dockingFunctions(key) = [overrides](key)
                Next
            End If
        End Sub

        Public Sub DisplayForm(ByVal form As Form, ByVal guid As Guid) Implements IPTPositioner.DisplayForm

            ' Categorizing must happen before the Tag may be replaced further down, since a
            ' category stored in Tag is lost once a FormSettings is put there.
            Dim category As FxbCategory = Categorize(form)

            radDock.SuspendLayout()
            radDock.ActiveWindow = Nothing

            Dim dockWindow As DockWindow = Nothing
            Dim tabLocation As DockTabStrip = FindBestTabFor(category)

            If tabLocation IsNot Nothing Then
                tabLocation.SuspendLayout()
                dockWindow = radDock.DockControl(form, tabLocation, DockPosition.Fill)
                tabLocation.ResumeLayout()
                tabLocation.Invalidate()
                tabLocation.Update()
            Else
                Dim dockingFunction = dockingFunctions(category)
                If dockingFunction IsNot Nothing Then
                    dockWindow = dockingFunction(form)
                End If
            End If

            If dockWindow Is Nothing Then dockWindow = FloatWindow(form)

            ' An existing FormSettings keeps its own mapper id and only a new one gets this guid;
            ' the associated dock window is updated in both cases.
            If form.Tag Is Nothing OrElse Not TypeOf form.Tag Is Forms.FormSettings Then
                form.Tag = New Forms.FormSettings
                CType(form.Tag, Forms.FormSettings).DockWorkspaceWindowMapperId = guid
            End If
            CType(form.Tag, Forms.FormSettings).AssociatedDockWindow = dockWindow

            dockWindow.Name = form.GetType.ToString + ";" + guid.ToString
            radDock.ActiveWindow = dockWindow

            radDock.ResumeLayout()

            dockWindow.SetCaption(form.Text)
            dockWindow.Select()
        End Sub

        ''' <summary>
        ''' The parameter is untyped, so form.Category is a late-bound call; a control without that
        ''' member, or one whose call throws, is treated as Unknown. A category stored in Tag takes
        ''' priority.
        ''' </summary>
        Protected Overridable Function Categorize(form) As Object
            If form.Tag IsNot Nothing AndAlso TypeOf form.Tag Is FxbCategory Then
                Return CType(form.Tag, FxbCategory)
            Else
                Dim cat As FxbCategory = FxbCategory.Unknown
                Try
                    cat = form.Category
                Catch e As Exception
                End Try
                Return cat
            End If
        End Function

        Private Function FloatWindow(ByVal form As Form) As ToolWindow

            Dim toolWindow As New ToolWindow

            Main.Main.workspace.mainGroup.SetFormDockableProperties(form)
            form.Show()

            ' Kept so the floating frame's client area can be set back to the form's own size once
            ' RadDock has created the frame.
            Dim formInitialSize As New Size(form.Size.Width, form.Size.Height)
            Dim desiredSize As Size = toolWindow.PreferredSize

            ' Ensure the area is large enough for the form
            desiredSize = New Size(Math.Max(form.Size.Width, desiredSize.Width), Math.Max(form.Size.Height, desiredSize.Height))

            ' Ensure the area is not too big
            desiredSize.Width = Math.Min(desiredSize.Width, radDock.Bounds.Width)
            desiredSize.Height = Math.Min(desiredSize.Height, radDock.Bounds.Height)

            toolWindow.Controls.Add(form)
            toolWindow.Text = form.Text

            ' Example: a 900x300 form with a 200x150 preferred size gives 900x300, and inside an
            ' 800x600 dock this is clipped to 800x300 and centred on the dock's screen rectangle.
            Dim floatBounds As Rectangle = DockHelper.CenterRect(radDock.RectangleToScreen(radDock.ClientRectangle), desiredSize)

            ' Keep window within the boundaries of the screen
            Dim targetScreen As Screen = Screen.FromControl(radDock)
            ' The rectangle is shifted, not resized; with screen X 0 and width 1920, bounds at X
            ' 1500 with width 600 would end at 2100, so X becomes 1320.
            If floatBounds.X < targetScreen.Bounds.X Then
                floatBounds.X = targetScreen.Bounds.X
            ElseIf floatBounds.X + floatBounds.Width > targetScreen.Bounds.X + targetScreen.Bounds.Width Then
                floatBounds.X = targetScreen.Bounds.X + targetScreen.Bounds.Width - floatBounds.Width
            End If

            If floatBounds.Y < targetScreen.Bounds.Y Then
                floatBounds.Y = targetScreen.Bounds.Y
            ElseIf floatBounds.Y + floatBounds.Height > targetScreen.Bounds.Y + targetScreen.Bounds.Height Then
                floatBounds.Y = targetScreen.Bounds.Y + targetScreen.Bounds.Height - floatBounds.Height
            End If

            radDock.FloatWindow(toolWindow, floatBounds)

            If toolWindow.FloatingParent IsNot Nothing Then
                CType(toolWindow.FloatingParent, Form).ClientSize = formInitialSize
            End If

            Return toolWindow

        End Function


        Private Function DockAndAutoHide(ByVal form As Form, ByVal position As DockPosition) As DockWindow
            Dim dockWindow As HostWindow = radDock.DockControl(form, position)
            dockWindow.DockState = DockState.AutoHide
            Return dockWindow
        End Function

        Protected Overridable Function FindBestTabFor(category As FxbCategory) As Telerik.WinControls.UI.Docking.DockTabStrip

            ' Unknown forms never join an existing tab strip, so they go straight to their docking
            ' function.
            If category = FxbCategory.Unknown Then
                Return Nothing
            End If

            ' For each visible tab strip, counts the dock windows whose first child control has
            ' the same category and picks the strip with the highest count. Ties keep the order
            ' GetDockWindows returns, because OrderByDescending is stable.
            Dim tabs = From x In Telerik.WinControls.UI.Docking.DockHelper.GetDockWindows(radDock, True, radDock)
                       Where x.DockTabStrip IsNot Nothing AndAlso x.DockTabStrip.Visible
                       Where x.HasChildren AndAlso Categorize(x.Controls(0)) = category
                       Group By DockTabStrip = x.DockTabStrip Into Group, Count()
                       Order By Count Descending

            Return tabs.FirstOrDefault?.DockTabStrip

        End Function

    End Class

End Namespace
