' Styles Telerik dock windows: it sets their caption text and their title-bar colours and fonts
' according to whether the window is auto-hidden, docked or floating. The public SetTitleBarStyle
' overloads chain together. The one-argument form works out whether the window is active, the next
' form supplies the workspace dock-window style, and the private form picks the style and finds
' the fill and text primitives for the current state. ApplyTextStyle and ApplyFillStyle then copy
' the values, and each skips a missing primitive or style.
Imports System.Runtime.CompilerServices
Imports System.Reflection
Imports Telerik.WinControls
Imports Telerik.WinControls.UI


Namespace Controls

    Public Module ControlExtensions

        ''' <summary>
        ''' Sets the window Text first, then copies the caption onto the element shown for the
        ''' current dock state. Any exception is swallowed by the empty Catch, which can leave the
        ''' caption only partly updated.
        ''' </summary>
        <Extension()>
        Public Sub SetCaption(ByRef ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow, ByRef windowCaption As String)
            Try
                If ptDockWindow IsNot Nothing Then

                    'set caption and forcer Tab handle (on which we can find the Text Primitive) to repaint
                    ptDockWindow.Text = windowCaption
                    ' Forces the tab strip to lay out again, so the tab holding the text primitive
                    ' repaints with the new caption.
                    CType(ptDockWindow, TabPanel).TabStrip.PerformLayout()

                    ' There is no Case Else, so a dock state other than these three gets only the
                    ' window Text set above.
                    Select Case ptDockWindow.DockState
                        Case Telerik.WinControls.UI.Docking.DockState.AutoHide
                            ptDockWindow.AutoHideTab.Text = windowCaption
                        Case Telerik.WinControls.UI.Docking.DockState.Docked
                            CType(ptDockWindow, TabPanel).TabStrip.Text = windowCaption
                        Case Telerik.WinControls.UI.Docking.DockState.Floating
                            ptDockWindow.FloatingParent.Text = windowCaption
                    End Select
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Treats the window as active only when its DockManager reports it as ActiveWindow. A
        ''' window without a manager gets the unselected style.
        ''' </summary>
        <Extension()>
        Public Sub SetTitleBarStyle(ByRef ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow)

            If ptDockWindow IsNot Nothing Then
                Dim setTitleBarActiveStyle As Boolean = False
                If ptDockWindow.DockManager IsNot Nothing AndAlso ptDockWindow.DockManager.ActiveWindow Is ptDockWindow Then
                    setTitleBarActiveStyle = True
                End If
                SetTitleBarStyle(ptDockWindow, setTitleBarActiveStyle)
            End If
        End Sub


        ''' <summary>
        ''' Uses the application-wide dock-window title-bar style held in the workspace styles.
        ''' </summary>
        <Extension()>
        Public Sub SetTitleBarStyle(ByRef ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow, isWindowActive As Boolean)
            SetTitleBarStyle(ptDockWindow, ProTrader.Main.Main.workspace.styles.dockWindow, isWindowActive)
        End Sub

        ''' <summary>
        ''' Each dock state has a selected and an unselected style and its own place where the
        ''' primitives live. If the state matches none of the cases, styleToApply stays Nothing and
        ''' nothing is changed. If only one primitive is found, only that one is styled.
        ''' </summary>
        Private Sub SetTitleBarStyle(ByRef ptDockWindow As Telerik.WinControls.UI.Docking.DockWindow, ByRef wndStyle As workspace.PTDockWindowTitleBarStyle, isWindowActive As Boolean)
            If ptDockWindow IsNot Nothing Then

                Dim tbFill As Primitives.FillPrimitive = Nothing
                Dim tbCaption As Primitives.TextPrimitive = Nothing
                Dim styleToApply As workspace.PTRadControlFillStyleData = Nothing
                Select Case ptDockWindow.DockState
                    Case Docking.DockState.AutoHide
                        If isWindowActive Then
                            styleToApply = wndStyle.autoHideSelectedStyle
                        Else
                            styleToApply = wndStyle.autoHideUnselectedStyle
                        End If

                        Dim tabItem = ptDockWindow.AutoHideTab
                        If tabItem IsNot Nothing Then
                            tbCaption = tabItem.TextPrimitive
                            ' Of the auto-hide tab's FillPrimitive children, only the one whose
                            ' Class is "TabFill" is taken.
                            tbFill = tabItem.GetChildByTypeAndClass(Of Primitives.FillPrimitive)("TabFill")
                        End If
                    Case Docking.DockState.Docked
                        If isWindowActive Then
                            styleToApply = wndStyle.dockedSelectedStyle
                        Else
                            styleToApply = wndStyle.dockedUnselectedStyle
                        End If
                        Dim dockStrip As Telerik.WinControls.UI.Docking.ToolTabStrip = TryCast(CType(ptDockWindow, TabPanel).TabStrip, Telerik.WinControls.UI.Docking.ToolTabStrip)
                        If dockStrip IsNot Nothing Then
                            ' The docked caption primitives are read by reflection from non-public
                            ' fields of the ToolTabStrip. If a field is absent or has a different
                            ' type, the result is Nothing and that part is skipped.
                            tbFill = dockStrip.GetNonPublicFieldByName(Of Primitives.FillPrimitive)("captionFill")
                            tbCaption = dockStrip.GetNonPublicFieldByName(Of Primitives.TextPrimitive)("captionText")
                        End If
                    Case Docking.DockState.Floating
                        If isWindowActive Then
                            styleToApply = wndStyle.floatingSelectedStyle
                        Else
                            styleToApply = wndStyle.floatingUnselectedStyle
                        End If
                        Dim dockFloatWnd As Docking.FloatingWindow = ptDockWindow.FloatingParent
                        If dockFloatWnd IsNot Nothing Then
                            tbFill = dockFloatWnd.FormElement.TitleBar.FillPrimitive
                            tbCaption = dockFloatWnd.FormElement.TitleBar.TitlePrimitive
                        End If
                End Select
                If styleToApply IsNot Nothing Then

                    ApplyTextStyle(tbCaption, styleToApply.font)
                    ApplyFillStyle(tbFill, styleToApply)
                End If
            End If
        End Sub


#Region " Helper Methods "
        ''' <summary>
        ''' Takes the first child of type T with no class filter, by passing Nothing as the class
        ''' name.
        ''' </summary>
        <Extension()>
        Public Function GetFirstChildByType(Of T As {RadElement})(ByVal radElement As RadElement) As T
            Return GetFirstChild(Of T)(radElement, Nothing)
        End Function

        <Extension()>
        Public Function GetChildByTypeAndClass(Of T As {RadElement})(ByVal radElement As RadElement, ByVal className As String) As T
            Return GetFirstChild(Of T)(radElement, className)
        End Function

        ''' <summary>
        ''' Gets the children of type T through GetChildrenByType and casts them. A null or empty
        ''' className returns the first child found; otherwise it returns the first child whose
        ''' Class matches exactly. A null element, no children or no match all give Nothing.
        ''' </summary>
        Private Function GetFirstChild(Of T As {RadElement})(ByVal radElement As RadElement, className As String) As T
            Dim childByType As T = Nothing

            If radElement IsNot Nothing Then
                Dim theChildren As IEnumerable(Of T) = radElement.GetChildrenByType(GetType(T))?.Cast(Of T)
                If theChildren IsNot Nothing AndAlso theChildren.Any Then
                    If Not String.IsNullOrEmpty(className) Then
                        childByType = theChildren.FirstOrDefault(Function(c As T) c.Class = className)
                    Else
                        childByType = theChildren.FirstOrDefault
                    End If
                End If
            End If
            Return childByType

        End Function

        <Extension()>
        Private Function GetNonPublicFieldByName(Of T As {Class})(ByVal [source] As Object, ByVal fieldName As String) As T
            Dim fieldValue As T = Nothing
            Dim fldInfo As FieldInfo = [source].GetType.GetField(fieldName, BindingFlags.Instance Or BindingFlags.NonPublic)
            If fldInfo IsNot Nothing Then
                fieldValue = TryCast(fldInfo.GetValue([source]), T)
            End If
            Return fieldValue
        End Function

        <Extension()>
        Public Sub ApplyTextStyle(tp As Primitives.TextPrimitive, fontToApply As workspace.PTXmlFont)
            ' Both the font and the fore colour come from the same PTXmlFont, converted with
            ' ToFont and ToColor.
            If tp IsNot Nothing AndAlso fontToApply IsNot Nothing Then
                tp.Font = fontToApply.ToFont
                tp.ForeColor = fontToApply.foreColor.ToColor
            End If
        End Sub

        <Extension()>
        Public Sub ApplyFillStyle(fp As Primitives.FillPrimitive, styleToApply As workspace.PTRadControlFillStyleData)
            ' backColor is always applied. BackColor2 to BackColor4 are overwritten only when the
            ' style defines them, so otherwise the primitive keeps its current colours. The
            ' gradient settings are always copied through their Value.
            If fp IsNot Nothing AndAlso styleToApply IsNot Nothing Then
                fp.BackColor = styleToApply.backColor.ToColor
                If styleToApply.backColor2 IsNot Nothing Then fp.BackColor2 = styleToApply.backColor2.ToColor
                If styleToApply.backColor3 IsNot Nothing Then fp.BackColor3 = styleToApply.backColor3.ToColor
                If styleToApply.backColor4 IsNot Nothing Then fp.BackColor4 = styleToApply.backColor4.ToColor
                fp.GradientStyle = styleToApply.gradientStyle.Value
                fp.GradientAngle = styleToApply.gradientAngle.Value
                fp.NumberOfColors = styleToApply.numberOfColors.Value
                fp.GradientPercentage = styleToApply.gradientPercentage.Value
                fp.GradientPercentage2 = styleToApply.gradientPercentage2.Value
            End If
        End Sub
#End Region


    End Module

End Namespace
