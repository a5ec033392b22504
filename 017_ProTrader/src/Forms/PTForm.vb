' Serves as the common base for the application's windows, tying each form to the workspace, the
' window style and the account list, and timing its life from construction through load to first
' show. The constructor records the creation time, workspace group and style, and subscribes to
' account updates. OnLoad applies saved workspace settings, runs the derived OnLoadCore, then
' restyles and titles the form. OnShown records timings and sets mShown, which is what lets
' NotifyWorkspaceChanged raise Changed. Modal forms go into one shared list so CloseAllModalForms
' can close them, and many helpers move control updates onto the UI thread through Invoke.
Imports System.Runtime.InteropServices
Imports EvtaTro.ProTrader.Model.Interfaces
Imports Models
Imports Models.Workspace
Imports ProTrader.Strings
Imports ProTrader.Utilities
Imports ProTrader.config
Imports Models.Application
Imports EvtaTro.Tools.Common.UI.DevEx.Controls
Imports EvtaTro.Tools.Common
Imports Models.User


Namespace Forms
    ''' <summary>
    ''' Meets IPersistence through the Changed event, and the dock-hosting interface through
    ''' CaptionText, which returns the form's Text.
    ''' </summary>
    Public Class PTForm
        Implements IPersistence, Controls.IPTRadDockHostedControl

        ''' <summary>
        ''' Grid step used by the size and position rounding helpers; at 1 every whole pixel is
        ''' already on the grid, so those helpers leave values as they are.
        ''' </summary>
        Public Const GRID_SIZE As Integer = 1
        Private Const SNAP_DISTANCE As Integer = 15

        ''' <summary>
        ''' Field order matches the Win32 POINT layout of two 32-bit integers, as MINMAXINFO needs.
        ''' </summary>
        Private Structure POINTAPI
            Dim x As Integer
            Dim y As Integer
        End Structure

        ''' <summary>
        ''' Laid out like the Win32 MINMAXINFO structure that comes with WM_GETMINMAXINFO: five
        ''' points in this fixed order.
        ''' </summary>
        Private Structure MINMAXINFO
            Dim ptReserved As POINTAPI
            Dim ptMaxSize As POINTAPI
            Dim ptMaxPosition As POINTAPI
            Dim ptMinTrackSize As POINTAPI
            Dim ptMaxTrackSize As POINTAPI
        End Structure

        ''' <summary>
        ''' Sequential layout so it can be marshalled from the lParam of WM_WINDOWPOSCHANGING,
        ''' matching the Win32 WINDOWPOS fields in order.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure WINDOWPOS
            Public hwnd As IntPtr
            Public hwndInsertAfter As IntPtr
            Public x As Integer
            Public y As Integer
            Public cx As Integer
            Public cy As Integer
            Public flags As Integer
        End Structure

        ''' <summary>
        ''' Standard Win32 message identifiers compared against Message.Msg in WndProc.
        ''' </summary>
        Public Enum Msgs As Integer
            WM_NCLBUTTONDOWN = &HA1
            WM_NCLBUTTONUP = &HA0
            WM_WINDOWPOSCHANGING = &H46
            WM_GETMINMAXINFO = &H24
        End Enum

        ''' <summary>
        ''' Bit flags, where each stricter rule includes the bits of the looser one, so a test
        ''' against the full mask also requires the rules it builds on.
        ''' </summary>
        Public Enum PTControlValidation
            required = 1
            numeric = 2
            nonNegative = numeric Or 4 '6
            positive = nonNegative Or 8 '14
            maxValue = numeric Or 16 '18
            ''' <summary>
            ''' Aliases that map older names onto the same flag values; PT_NUMBER and PT_DEZIMAL are
            ''' both plain numeric.
            ''' </summary>
            PT_NOT_EMPTY = required : PT_NUMBER = numeric : PT_DEZIMAL = numeric : PT_POSITIVE_NUMBER = positive : PT_MAX_VALUE = maxValue
        End Enum

        ''' <summary>
        ''' Sentinel for newLeft and newTop meaning no position has been assigned yet.
        ''' </summary>
        Public Const UNASSIGNED As Integer = -99999
        ''' <summary>
        ''' Benchmarker for this form instance; OnLoad and OnShown open sections on it, and OnShown
        ''' logs and clears it.
        ''' </summary>
        Public FormBM As IBenchmarker = Models.Application.ApplicationModel.GetBenchmarker()

        Public newLeft As Integer = UNASSIGNED
        Public newTop As Integer = UNASSIGNED
        Public newHeight As Integer
        Public newWidth As Integer

        Public frmLeftOfMe As PTForm = Nothing
        Public frmAboveMe As PTForm = Nothing
        Public frmRightOfMe As PTForm = Nothing
        Public frmBelowMe As PTForm = Nothing

        ''' <summary>
        ''' No code here assigns these two gaps, so GapToRightEdge and GapToBottomEdge report
        ''' whatever value they are given elsewhere.
        ''' </summary>
        Private m_gapToBottomEdge As Integer
        Private m_gapToRightEdge As Integer
        ''' <summary>
        ''' Changed here only through the NormalSize and NormalLocation setters.
        ''' </summary>
        Private m_rectNormal As Rectangle
        ''' <summary>
        ''' Set by the constructor; a dockable window is given no border in UpdateStyle.
        ''' </summary>
        Private m_dockableWindow As Boolean = True
        Private m_category As workspace.FxbCategory = workspace.FxbCategory.Unknown

        ' maintain the list here for loading to other windows
        Protected mAccountList As Dictionary(Of Integer, accountInfoStruct)

        Public Event Changed As EventHandler Implements IPersistence.Changed
        ''' <summary>
        ''' Created once so each account update can BeginInvoke the same delegate instead of making
        ''' a new one.
        ''' </summary>
        Private mAccountInfoUpdateDelegate As New MethodInvoker(AddressOf AccountInfoUpdate)

        Protected mMsgBox As IMessageBox
        Protected mWindowStyle As workspace.PTWindowStyle
        Protected mClosing As Boolean
        Private mDateNew As DateTime
        Private mDateLoad As DateTime
        Private mDateShown As DateTime
        Protected mShown As Boolean = False
        ''' <summary>
        ''' Border style captured at construction, before UpdateStyle changes it, so each restyle
        ''' decides fixed versus sizable from the designed style rather than from the tool or dialog
        ''' variant applied last time.
        ''' </summary>
        Protected mFormBorderStyle As FormBorderStyle

        Protected mCreatedByWorkspaceLoad As Boolean = False
        Private mCreatedByTemplateLoad As Boolean = False
        Protected mAccountWorkspace As config.PTConfiguration.PTAccountWorkspaces
        Private mTrackMouseDown As Boolean = False
        ''' <summary>
        ''' Set and cleared by the MouseDown and MouseUp handlers that trackMouseDown attaches
        ''' across the control tree.
        ''' </summary>
        Protected mMouseDownOnClientArea As Boolean
        Protected mMouseHook As Base.PTMouseHook
        Private mWidthFromWorkspace As Integer = 0

        Public workspaceGroup As workspace.PTWorkspaceWindowGroup
        Public workspaceWindow As workspace.PTWorkspaceWindow

        ''' <summary>
        ''' Shared by all PTForm instances: OnLoad adds modal forms and OnFormClosing removes them,
        ''' so CloseAllModalForms sees only modal forms that have not started closing.
        ''' </summary>
        Protected Shared mModalForms As New ArrayList

        ''' <summary>
        ''' A parameterless form is treated as neither loaded from a workspace nor dockable.
        ''' </summary>
        Public Sub New()
            MyClass.New(False, False)
        End Sub

        Public Sub New(ByVal dockableWindow As Boolean)
            MyClass.New(False, dockableWindow)
        End Sub

        Public Sub New(LoadedByWorkspace As Boolean, dockableWindow As Boolean)

            ' Double buffering is turned on before InitializeComponent so the designed controls
            ' are created on a buffered form.
            Me.DoubleBuffered = True

            ' Reference time for the load and show timings recorded in OnShown.
            mDateNew = Now
            m_dockableWindow = dockableWindow

            ' Starting one hour before creation guarantees mDateShown is earlier than mDateNew,
            ' which is the test OnShown uses to record timings only on the first show.
            mDateShown = mDateNew.Subtract(New TimeSpan(1, 0, 0))
            mCreatedByWorkspaceLoad = LoadedByWorkspace

            InitializeComponent()
            ' Uses this class's DesignMode, which depends only on whether Main.Strings is set; in
            ' the designer the workspace, logger and message box are skipped.
            If Not Me.DesignMode Then
                workspaceGroup = Main.workspace.mainGroup

                ApplicationModel.Logger.WriteToLog("Opening " & Me.GetType().Name, LoggerConstants.LogLevel.Debug)
                mMsgBox = ApplicationModel.AppMsgBox
                mFormBorderStyle = Me.FormBorderStyle
                mWindowStyle = Main.workspace.styles.window
            End If
            ' update account collection
            SetupAccountList(True)
        End Sub

        '''<summary>
        ''' returns true if running in the Visual Studio Forms designer
        '''</summary>
        Protected ReadOnly Property DesignMode() As Boolean
            Get
                ' Design mode is inferred from the application strings not being loaded yet; if
                ' reading them throws, the form is treated as running.
                Try
                    If Main.Strings Is Nothing Then
                        Return True
                    End If
                    Return False
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property

        Public ReadOnly Property mStrings() As PTStrings
            Get
                Return Main.Strings
            End Get
        End Property

        Public ReadOnly Property IsShown() As Boolean
            Get
                Return mShown
            End Get
        End Property

        Public ReadOnly Property createdByWorkspaceLoad() As Boolean
            Get
                Return mCreatedByWorkspaceLoad
            End Get
        End Property

        ''' <summary>
        ''' Template loading is tracked through the group: the form must be workspace-loaded and its
        ''' group marked fromTemplate, and with no group the answer is False.
        ''' </summary>
        Public ReadOnly Property createdByTemplateLoad() As Boolean
            Get
                If workspaceGroup IsNot Nothing Then
                    Return mCreatedByWorkspaceLoad And workspaceGroup.fromTemplate
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' returns the bounds as they were before
        ''' the window was resized
        ''' </summary>
        Public ReadOnly Property NormalBounds() As Rectangle
            Get
                Return m_rectNormal
            End Get
        End Property

        ''' <summary>
        ''' returns the size as they were before
        ''' the window was resized
        ''' </summary>
        Public Property NormalSize() As Size
            Set(ByVal value As Size)
                ' Size and location are kept in one rectangle, so setting one leaves the other as
                ' it was.
                m_rectNormal.Size = value
            End Set
            Get
                Return m_rectNormal.Size
            End Get
        End Property

        ''' <summary>
        ''' returns the location as they were before
        ''' the window was resized
        ''' </summary>
        Public Property NormalLocation() As Point
            Set(ByVal value As Point)
                m_rectNormal.Location = value
            End Set
            Get
                Return m_rectNormal.Location
            End Get
        End Property

        Public ReadOnly Property GapToRightEdge() As Integer
            Get
                Return m_gapToRightEdge
            End Get
        End Property

        Public ReadOnly Property GapToBottomEdge() As Integer
            Get
                Return m_gapToBottomEdge
            End Get
        End Property

        Public Property widthFromWorkspace() As Integer
            Get
                Return mWidthFromWorkspace
            End Get
            Set(ByVal value As Integer)
                mWidthFromWorkspace = value
            End Set
        End Property

        ''' <summary>
        ''' Turning tracking on creates a new mouse hook and attaches MouseDown and MouseUp handlers
        ''' to every control present at that moment; turning it off disposes the hook and detaches
        ''' the same handlers. Controls added later are not covered.
        ''' </summary>
        Protected Property trackMouseDown() As Boolean
            Get
                Return mTrackMouseDown
            End Get
            Set(ByVal value As Boolean)
                mTrackMouseDown = value
                If mTrackMouseDown Then
                    mMouseHook = New Base.PTMouseHook
                    AddMouseEventHandlerToControl(Me)
                Else
                    If Not mMouseHook Is Nothing Then
                        mMouseHook.Dispose()
                        RemoveMouseEventHandlerToControl(Me)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Throws unless trackMouseDown was set to True first, because mMouseHook exists only after
        ''' that.
        ''' </summary>
        Protected ReadOnly Property mouseIsDown() As Boolean
            Get
                If Not mTrackMouseDown Then
                    Throw New Exception("trackMouseDown was not set")
                End If
                ' Down if the press started on a client control or the hook reports the button as
                ' down.
                Return mMouseDownOnClientArea Or mMouseHook.mouseDown
            End Get
        End Property

        Public Property Category As workspace.FxbCategory
            Get
                Return m_category
            End Get
            Protected Set(value As workspace.FxbCategory)
                m_category = value
            End Set
        End Property

        ''' <summary>
        ''' The base has no title of its own; a derived form must override DefaultTitle or Title, or
        ''' UpdateWindowTitle throws when it reads Title.
        ''' </summary>
        Protected Overridable ReadOnly Property DefaultTitle As String
            Get
                Throw New NotSupportedException("This property must be overridden in a derived class.")
            End Get
        End Property

        Public Overridable ReadOnly Property Title As String
            Get
                Return DefaultTitle
            End Get
        End Property

        ''' <summary>
        ''' Changes made before the first show, such as those applied from the workspace during
        ''' load, do not raise Changed because mShown is still False.
        ''' </summary>
        Protected Sub NotifyWorkspaceChanged()
            If mShown Then
                RaiseEvent Changed(Me, New EventArgs())
            End If
        End Sub

        ''' <summary>
        ''' Only stores the style; it is applied on the next UpdateStyle, which reloads the style
        ''' from the workspace anyway.
        ''' </summary>
        Public Sub SetWindowStyle(ByRef style As workspace.PTWindowStyle)
            mWindowStyle = style
        End Sub

        ''' <summary>
        ''' Re-reads the current window style each call, applies colours, font and caption buttons,
        ''' and picks a border from the designed border style and the style's toolBorder setting.
        ''' With no style, nothing changes.
        ''' </summary>
        Public Overridable Sub UpdateStyle()
            mWindowStyle = Main.workspace.styles.window
            If Not mWindowStyle Is Nothing Then
                ' Outer size is saved because changing the border style can change the form's
                ' outer size; it is put back below so the window keeps its footprint.
                Dim currentHeight As Integer = Me.Height
                Dim currentWidth As Integer = Me.Width

                Me.BackColor = mWindowStyle.backColor.ToColor
                Me.Font = mWindowStyle.font.ToFont
                Me.ForeColor = mWindowStyle.font.foreColor.ToColor
                Me.MaximizeBox = mWindowStyle.maximizeBox
                Me.MinimizeBox = mWindowStyle.minimizeBox

                ' Non-dockable forms keep fixed or sizable as designed and only switch between the
                ' tool and normal variants; a fixed non-tool window also loses its maximize box.
                If m_dockableWindow = False Then
                    If BorderStyleIsFixed(mFormBorderStyle) Then
                        If mWindowStyle.toolBorder Then
                            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
                        Else
                            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
                            Me.MaximizeBox = False
                        End If
                    Else
                        If mWindowStyle.toolBorder Then
                            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
                        Else
                            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
                        End If
                    End If
                Else
                    ' Dockable windows are drawn without a border of their own, and the stored
                    ' style is updated so later restyles stay borderless.
                    Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                    mFormBorderStyle = Me.FormBorderStyle
                End If

                If Not (Me.Height = currentHeight) Then
                    Me.Height = currentHeight
                End If

                If Not (Me.Width = currentWidth) Then
                    Me.Width = currentWidth
                End If

                ' Only direct children that are panels, picture boxes or DevExpress tab controls
                ' are restyled, plus one level of their children and the controls inside a
                ' PTWaitButton; deeper controls keep their colours.
                For Each ctrl As Control In Me.Controls
                    If TypeOf (ctrl) Is Panel Or TypeOf (ctrl) Is PictureBox Or TypeOf (ctrl) Is DevExpress.XtraTab.XtraTabControl Then
                        ctrl.BackColor = mWindowStyle.backColor.ToColor
                        For Each subControl As Control In ctrl.Controls
                            If TypeOf (subControl) Is WaitingControl Then
                                subControl.BackColor = mWindowStyle.backColor.ToColor
                            End If

                            If TypeOf (subControl) Is TabPage Then
                                subControl.BackColor = mWindowStyle.backColor.ToColor
                            End If

                            If TypeOf (subControl) Is Button Then
                                subControl.BackColor = mWindowStyle.buttonBackColor.ToColor
                            End If

                            If TypeOf (subControl) Is Controls.PTWaitButton Then
                                For Each subControlInButton As Control In subControl.Controls
                                    If TypeOf (subControlInButton) Is WaitingControl Then
                                        subControlInButton.BackColor = mWindowStyle.backColor.ToColor
                                    End If
                                    If TypeOf (subControlInButton) Is Button Then
                                        subControlInButton.BackColor = mWindowStyle.buttonBackColor.ToColor
                                    End If

                                Next
                            End If
                        Next
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' The draw arguments are not used; only the tab's background colour is reset from the
        ''' current style.
        ''' </summary>
        Public Sub SetTabBackColor(ByRef myTab As DevExpress.XtraTab.XtraTabControl, ByVal e As System.Windows.Forms.DrawItemEventArgs)
            myTab.BackColor = mWindowStyle.backColor.ToColor
        End Sub

        Public ReadOnly Property groupIsLoading() As Boolean
            Get
                If (workspaceGroup IsNot Nothing) AndAlso (workspaceGroup.loading) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Private ReadOnly Property NameForLog() As String
            Get
                Return "Win." & Me.GetType().Name
            End Get
        End Property

        ''' <summary>
        ''' While the workspace group is loading, the close is cancelled so a half-loaded group is
        ''' not broken up. In design mode the method returns before MyBase, so FormClosing handlers
        ''' are not raised. Errors are logged and not rethrown.
        ''' </summary>
        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            Try

                If DesignMode Then
                    Return
                End If

                If workspaceGroup IsNot Nothing AndAlso workspaceGroup.loading Then
                    e.Cancel = True
                End If

                ' mClosing is set and the form leaves the modal list before MyBase runs, so
                ' FormClosing handlers already see the form as closing.
                If Not e.Cancel Then
                    mClosing = True
                    mModalForms.Remove(Me)
                End If
                MyBase.OnFormClosing(e)
                ' A FormClosing handler that cancels keeps the window open, and so not closing.
                If e.Cancel Then mClosing = False
            Catch ex As Exception
                mMsgBox.LogErrorMsg(ex)
            End Try

        End Sub
        ''' <summary>
        ''' Opened in OnLoad and disposed in OnShown, so it measures the time from load to first
        ''' show.
        ''' </summary>
        Private m_loadToShownSection As IBenchmarkingSection

        ''' <summary>
        ''' Order matters: saved workspace settings are copied in first, then the derived OnLoadCore
        ''' runs, then the tab, account, modal, Enter-handler, style and title setup follows only if
        ''' the form is not closing. MyBase.OnLoad runs last, so Load handlers see the finished
        ''' form.
        ''' </summary>
        Protected Overrides Sub OnLoad(e As EventArgs)
            Using bmLoad = Models.Application.ApplicationModel.CreateBenchmarkingSection(FormBM, "Load")
                Try
                    m_loadToShownSection = Models.Application.ApplicationModel.CreateBenchmarkingSection(FormBM, "LoadToShown")
                    ' Exit Try still runs the Finally block and MyBase.OnLoad, so design mode
                    ' skips only the setup.
                    If DesignMode() Then
                        Exit Try
                    End If

                    ' A load time later than mDateNew is what lets OnShown record timings; if this
                    ' line is skipped, mDateLoad stays at its default and no timing is recorded.
                    mDateLoad = Now
                    If workspaceWindow IsNot Nothing Then
                        Using Models.Application.ApplicationModel.CreateBenchmarkingSection(FormBM, "load.wrkspc")
                            workspaceWindow.CopyTo(Me)
                        End Using
                    End If
                    ' Cleared before OnLoadCore so that a Close called from inside OnLoadCore,
                    ' which sets mClosing through OnFormClosing, makes the remaining setup be
                    ' skipped.
                    mClosing = False
                    Using Models.Application.ApplicationModel.CreateBenchmarkingSection(FormBM, "core")
                        OnLoadCore()
                    End Using

                    If Not mClosing Then
                        ' Links the form's settings to the main tab that was selected when it
                        ' loaded.
                        If Me.Tag IsNot Nothing AndAlso TypeOf (Me.Tag) Is FormSettings Then
                            CType(Me.Tag, FormSettings).AssociatedTab = Main.mainForm.MainTabStrip.SelectedTab
                        End If
                        mAccountWorkspace = Main.config.GetAccountInfo(Base.PTUser.currentUser)
                        ' Modal forms are tracked for CloseAllModalForms and kept above other
                        ' windows.
                        If Me.Modal Then
                            mModalForms.Add(Me)
                            Me.TopMost = True
                        End If

                        ' Only direct child controls get the Enter handler, which moves focus to
                        ' the form itself.
                        For Each ctl As Control In Me.Controls
                            AddHandler ctl.Enter, AddressOf Me.PTForm_Enter
                        Next

                        UpdateStyle()
                        SetWindowTitle()
                    End If
                Catch ex As Exception
                    ' The derived form first cancels its own pending UI state, then the error is
                    ' shown; the Finally block resets the cursor whether or not load succeeded.
                    CancelOperationUI()
                    HandleError(ex)
                Finally
                    ResetFormUI()
                End Try
                MyBase.OnLoad(e)
            End Using
        End Sub

        Protected Overridable Sub HandleError(ex As Exception)
            mMsgBox.ErrorMsg(ex)
        End Sub

        Protected Overridable Sub ResetFormUI()
            Me.Cursor = Cursors.Default
        End Sub

        Protected Overridable Sub CancelOperationUI()
        End Sub

        ''' <summary>
        ''' Hook for derived forms to load their data; the base does nothing. Calling Close here
        ''' stops the rest of the base setup.
        ''' </summary>
        Protected Overridable Sub OnLoadCore()

        End Sub

        Public Function CaptionText() As String Implements Controls.IPTRadDockHostedControl.CaptionText
            Return Me.Text
        End Function

        ''' <summary>
        ''' Anything other than Sizable or SizableToolWindow counts as fixed, including None.
        ''' </summary>
        Protected Function BorderStyleIsFixed(ByVal borderStyle As FormBorderStyle) As Boolean
            Return Not (borderStyle = FormBorderStyle.Sizable) And Not (borderStyle = FormBorderStyle.SizableToolWindow)
        End Function

        ''' <summary>
        ''' Walks the BaseType chain and is also true when both types are the same. For PTForm
        ''' against Form: PTForm is not Form, its BaseType is Form, so the result is True. It
        ''' reaches False after Object, whose BaseType is Nothing.
        ''' </summary>
        Public Shared Function IsDescendentOf(ByVal baseType As Type, ByVal ofType As Type) As Boolean
            If Not baseType Is Nothing Then
                If baseType Is ofType Then
                    Return True
                End If
                Return IsDescendentOf(baseType.BaseType, ofType)
            End If
            Return False
        End Function

        Public Overridable Sub OnWorkspaceLoad()

        End Sub

        ''' <summary>
        ''' Same checks with no maximum, so the max-value rule never fails.
        ''' </summary>
        Public Function ValidateControlText(aControl As Control, validation As PTControlValidation) As Boolean
            Return ValidateControlText(aControl, validation, Nothing)
        End Function

        ''' <summary>
        ''' Each check runs only while the text is still valid, so the first failure decides the
        ''' message and the control gets focus. For validation positive (14) and text "-3": required
        ''' is skipped (14 And 1 = 0), numeric passes, nonNegative fails with
        ''' error.value.cannot.be.negative. Text "0" passes nonNegative and fails positive with
        ''' error.invalid.value.
        ''' </summary>
        Public Function ValidateControlText(aControl As Control, validation As PTControlValidation, maximum As Integer?) As Boolean
            ' Trimmed text is used for the required and numeric checks, while the range checks
            ' convert the untrimmed aControl.Text.
            Dim value As String = aControl.Text.Trim
            Dim isValid As Boolean = True
            Dim errorMsg As String = String.Empty
            Dim errorExtension As String = String.Empty

            ' The enum And result is converted to Boolean, so any nonzero overlap counts as set.
            If isValid AndAlso (validation And PTControlValidation.required) Then
                If String.IsNullOrEmpty(value) Then
                    errorMsg = "error.value.is.required"
                    isValid = False
                End If
            End If
            If isValid AndAlso (validation And PTControlValidation.numeric) Then
                If Not IsNumeric(value) Then
                    errorMsg = "error.invalid.value"
                    isValid = False
                End If
            End If
            ' maxValue includes the numeric bit, so this test passes for any validation with the
            ' numeric bit set; the limit applies only when a maximum is passed.
            If isValid AndAlso (validation And PTControlValidation.maxValue) Then
                If maximum.HasValue AndAlso StrToInt(aControl.Text) > maximum.Value Then
                    errorMsg = "error.value.greater.than.max.allowed"
                    errorExtension = " (" & maximum.Value & ")"
                    isValid = False
                End If
            End If
            ' These two tests compare against the full mask, so nonNegative needs bits 2 and 4 and
            ' positive needs bits 2, 4 and 8.
            If isValid AndAlso (validation And PTControlValidation.nonNegative) = PTControlValidation.nonNegative Then
                If StrToInt(aControl.Text) < 0 Then
                    errorMsg = "error.value.cannot.be.negative"
                    isValid = False
                End If
            End If
            If isValid AndAlso (validation And PTControlValidation.positive) = PTControlValidation.positive Then
                If StrToInt(aControl.Text) <= 0 Then
                    errorMsg = "error.invalid.value"
                    isValid = False
                End If
            End If

            If Not isValid Then
                mMsgBox.ErrorMsg(errorMsg, errorExtension)
                aControl.Focus()
            End If

            Return isValid
        End Function

        ''' <summary>
        ''' reload all fixed text, etc. from string collection
        ''' </summary>
        Public Overridable Sub UpdateLanguage()
            SetWindowTitle()
        End Sub

        ''' <summary>
        ''' Works on a copy of the list because each Close runs OnFormClosing, which removes the
        ''' form from mModalForms while the loop is running.
        ''' </summary>
        Public Shared Sub CloseAllModalForms()
            For Each frm As Form In mModalForms.ToArray()
                frm.Close()
            Next
        End Sub

        ''' <summary>
        ''' Handles updating the numeric drop downs display
        ''' state without requiring any user input
        ''' http://forum.codejock.com/index.php?showtopic=7713
        ''' </summary>
        ''' <param name="upDownCtrl">numeric updown control to refresh</param>
        Protected Shared Sub RefreshNumericDropDown(ByVal upDownCtrl As NumericUpDown)
            ' http://forum.codejock.com/index.php?showtopic=7713
            Dim d As Decimal = upDownCtrl.Value
            Dim min As Decimal = upDownCtrl.Minimum
            ' Drop Minimum to 0 so Value can be forced to 0, then restore d, which makes the
            ' control redraw. For example, Value 5 and Minimum 1 go to 0 and 0, then 5 and 1. When
            ' d is negative, Minimum drops to d instead, so d stays in range.
            upDownCtrl.Minimum = Math.Min(0D, d)
            upDownCtrl.Value = 0
            upDownCtrl.Value = d
            upDownCtrl.Minimum = min
        End Sub

        ''' <summary>
        ''' Also attached by OnLoad to each direct child's Enter event, so entering any of those
        ''' controls focuses the form; errors are only logged.
        ''' </summary>
        Private Sub PTForm_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Enter
            If Not DesignMode Then
                Try
                    Me.Focus()
                Catch ex As Exception
                    mMsgBox.LogErrorMsg(ex)
                End Try
            End If
        End Sub

        Private Sub Controls_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            mMouseDownOnClientArea = True
        End Sub

        Private Sub Controls_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            mMouseDownOnClientArea = False
        End Sub

        ''' <summary>
        ''' Recurses into children before the control itself, so the whole tree under aControl gets
        ''' the handlers; a failure is reported as a debug message and stops that branch.
        ''' </summary>
        Private Sub AddMouseEventHandlerToControl(ByRef aControl As Control)
            Try
                For Each childControl As Control In aControl.Controls
                    AddMouseEventHandlerToControl(childControl)
                Next
                AddHandler aControl.MouseDown, AddressOf Controls_MouseDown
                AddHandler aControl.MouseUp, AddressOf Controls_MouseUp
            Catch ex As Exception
                mMsgBox.DebugMsg(ex, "AddMouseeventHandlerToControl")
            End Try
        End Sub

        ''' <summary>
        ''' Mirror of AddMouseEventHandlerToControl; detaches the same handler pair across the
        ''' current control tree.
        ''' </summary>
        Private Sub RemoveMouseEventHandlerToControl(ByRef aControl As Control)
            Try
                For Each childControl As Control In aControl.Controls
                    RemoveMouseEventHandlerToControl(childControl)
                Next
                RemoveHandler aControl.MouseDown, AddressOf Controls_MouseDown
                RemoveHandler aControl.MouseUp, AddressOf Controls_MouseUp
            Catch ex As Exception
                mMsgBox.DebugMsg(ex, "RemoveMouseEventHandlerToControl")
            End Try
        End Sub

        ''' <summary>
        ''' Called from the application's account update event, possibly on another thread. The list
        ''' is refreshed without subscribing again, then AccountInfoUpdate is queued on the UI
        ''' thread, only if the handle exists and the form is not disposed.
        ''' </summary>
        Private Sub Account_OnInfoUpdate()
            ' make sure this form has the right list
            SetupAccountList(False)
            If Me.IsHandleCreated Then
                If Not Me.IsDisposed Then
                    Me.BeginInvoke(mAccountInfoUpdateDelegate)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Override to react to account changes; it always runs on the UI thread through
        ''' BeginInvoke.
        ''' </summary>
        Protected Overridable Sub AccountInfoUpdate()

        End Sub

        ''' <summary>
        ''' Takes the application's current account list; with no application object, both the list
        ''' and the subscription are left out. Only the constructor passes True, so the handler is
        ''' attached once per form.
        ''' </summary>
        Private Sub SetupAccountList(ByVal subscribeToUpdateEvent As Boolean)
            If Not Main.ptApplication Is Nothing Then
                mAccountList = Main.ptApplication.CurrentAccountList
                If subscribeToUpdateEvent Then
                    AddHandler Main.ptApplication.OnAccountInfoUpdate, AddressOf Me.Account_OnInfoUpdate
                End If
            End If
        End Sub

        Friend Overridable Function ScreenName() As String
            Return Me.GetType.Name
        End Function

        ''' <summary>
        ''' Timings are recorded only on the first show after a completed load, the Shown event is
        ''' raised, and only then is the form marked shown, so Shown handlers still see IsShown as
        ''' False.
        ''' </summary>
        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            Using bmLoad = Models.Application.ApplicationModel.CreateBenchmarkingSection(FormBM, "Shown")
                If Not DesignMode() Then
                    ' For a form created at time T and loaded after T, mDateShown still holds T
                    ' minus one hour, so the test passes; after it is set to Now it is no longer
                    ' earlier than T, so later shows record nothing.
                    If mDateShown < mDateNew And mDateLoad > mDateNew Then
                        mDateShown = Now
                        Dim lblSuffix As String = ""
                        If mCreatedByWorkspaceLoad Then
                            lblSuffix = "-from-workspace"
                        End If
                        recordTimings(lblSuffix)
                    End If
                End If
                MyBase.OnShown(e)
            End Using
            mShown = True
            ' Null-conditional because the section exists only if OnLoad ran.
            m_loadToShownSection?.Dispose()
            If Not DesignMode() Then
                Models.Application.ApplicationModel.LogBenchmarkerStats(NameForLog, FormBM, LoggerConstants.LogLevel.Info, False)
            End If
            ' Cleared after logging so any later benchmarks on this form start empty.
            FormBM.Clear()

        End Sub

        ''' <summary>
        ''' Both timings are measured from construction, one to load and one to first show, under
        ''' the form's ScreenName with "-from-workspace" added when the workspace created it.
        ''' </summary>
        Private Sub recordTimings(ByVal labelSuffix As String)
            Main.ptApplication.RecordTiming(ScreenName, "Window", ScreenName, "load" & labelSuffix, mDateNew, mDateLoad)
            Main.ptApplication.RecordTiming(ScreenName, "Window", ScreenName, "show" & labelSuffix, mDateNew, mDateShown)
        End Sub

        ''' <summary>
        ''' The Static flag is kept per form between calls: it is set on a non-client left button
        ''' press and cleared on its release. Every message still reaches MyBase.WndProc, whichever
        ''' branch runs.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            Static tracking As Boolean

            If m.Msg = Msgs.WM_NCLBUTTONDOWN Then
                tracking = True
            End If

            If m.Msg = Msgs.WM_NCLBUTTONUP Then
                tracking = False
            End If
            If tracking Then
                Dim currentWidth As Integer = Me.Width
                Dim currentHeight As Integer = Me.Height
                Dim currentLeft As Integer = Me.Left
                Dim currentTop As Integer = Me.Top
                ' A minimized or maximized window passes the message straight on.
                If WindowState <> FormWindowState.Normal Then
                    MyBase.WndProc(m)
                    Return
                End If

                Dim msg As Integer

                msg = m.Msg

                MyBase.WndProc(m)
            Else
                MyBase.WndProc(m)
            End If


        End Sub

        ''' <summary>
        ''' Steps one grid unit below the grid value at or above the input: ceiling of value over
        ''' GRID_SIZE, minus one, times GRID_SIZE. With GRID_SIZE 1, 10 becomes 9.
        ''' </summary>
        Private Function DecrementSizeOrPosition(ByVal WndPosValue As Integer) As Integer
            Return (CInt(Math.Ceiling(WndPosValue / GRID_SIZE)) - 1) * GRID_SIZE
        End Function

        ''' <summary>
        ''' Rounds up to the next grid multiple; with GRID_SIZE 1 the value comes back unchanged.
        ''' </summary>
        Private Function IncrementSizeOrPosition(ByVal WndPosValue As Integer) As Integer
            Return CInt(Math.Ceiling(WndPosValue / GRID_SIZE)) * GRID_SIZE
        End Function

        ''' <summary>
        ''' Rounds each dimension to the nearest grid multiple, sending a remainder up to half a
        ''' step (rounded up) down. For a grid of 10 the rounding point is 5, so a width of 104
        ''' becomes 100 and 106 becomes 110. With GRID_SIZE 1 the remainder is always 0 and the size
        ''' is unchanged.
        ''' </summary>
        Public Sub adjustSizeToGrid(ByRef mySize As Size)
            Dim unitsHigh As Integer
            Dim unitsWide As Integer
            ' Ceiling of half a grid step, so for GRID_SIZE 1 it is 1 and every remainder of 0
            ' rounds down.
            Dim roundingPoint As Double = Math.Ceiling(GRID_SIZE / 2)
            Dim height As Integer = mySize.Height
            Dim width As Integer = mySize.Width

            unitsHigh = height \ GRID_SIZE
            unitsWide = width \ GRID_SIZE
            Dim extraWidth As Integer = width Mod GRID_SIZE
            Dim extraHeight As Integer = height Mod GRID_SIZE

            If extraHeight <= roundingPoint Then
                height = unitsHigh * GRID_SIZE
            Else
                height = unitsHigh * GRID_SIZE + GRID_SIZE
            End If

            If extraWidth <= roundingPoint Then
                width = unitsWide * GRID_SIZE
            Else
                width = unitsWide * GRID_SIZE + GRID_SIZE
            End If
            mySize.Height = height
            mySize.Width = width
        End Sub

        ''' <summary>
        ''' From another thread the call is run again on the UI thread through Invoke, using the
        ''' top-level control when its handle exists and the form otherwise; Invoke is synchronous,
        ''' so the caller waits until the cursor is set.
        ''' </summary>
        Public Sub UpdateCursor(ByVal cursorState As System.Windows.Forms.Cursor)
            If Me.InvokeRequired Then
                If Me.TopLevelControl IsNot Nothing AndAlso Me.TopLevelControl.IsHandleCreated Then
                    Me.TopLevelControl.Invoke(New UpdateCursorDelegate(AddressOf UpdateCursor), cursorState)
                Else
                    Me.Invoke(New UpdateCursorDelegate(AddressOf UpdateCursor), cursorState)
                End If
            Else
                Me.Cursor = cursorState
            End If
        End Sub
        Public Delegate Sub UpdateCursorDelegate(ByVal cursorState As System.Windows.Forms.Cursor)
        ''' <summary>
        ''' Same marshalling as UpdateCursor, except the top-level control is used whenever it
        ''' exists, without checking its handle.
        ''' </summary>
        Protected Sub SetWindowTitle()
            If Me.InvokeRequired Then
                If Me.TopLevelControl IsNot Nothing Then
                    Me.TopLevelControl.Invoke(New MethodInvoker(AddressOf UpdateWindowTitle))
                Else
                    Me.Invoke(New MethodInvoker(AddressOf UpdateWindowTitle))
                End If
            Else
                UpdateWindowTitle()
            End If
        End Sub

        ''' <summary>
        ''' The title changes only when the form's settings allow it; the new text is then copied to
        ''' any dock window caption.
        ''' </summary>
        Protected Overridable Sub UpdateWindowTitle()
            If FormSettings.AllowWindowTitleChangeOnLanguageChange(Me.Tag) Then
                Me.Text = Title
                SetDockWindowTitle()
            End If
        End Sub

        ''' <summary>
        ''' Only forms whose Tag holds FormSettings with an associated dock window get their caption
        ''' copied.
        ''' </summary>
        Private Sub SetDockWindowTitle()
            If (Me.Tag IsNot Nothing AndAlso (TypeOf Me.Tag Is FormSettings) AndAlso CType(Me.Tag, FormSettings).AssociatedDockWindow IsNot Nothing) Then
                Dim fs As FormSettings = CType(Me.Tag, FormSettings)
                ProTrader.Controls.ControlExtensions.SetCaption(fs.AssociatedDockWindow, Me.Text)
            End If
        End Sub

        ''' <summary>
        ''' The delegate lets EnableUpdateButton call itself through Invoke, after which
        ''' InvokeRequired is False and the button is set directly.
        ''' </summary>
        Public Delegate Sub enableUpdateButtonDelegate(ByRef btnButton As Controls.PTWaitButton, ByVal blnEnabled As Boolean)
        Public Sub EnableUpdateButton(ByRef btnButton As Controls.PTWaitButton, ByVal blnEnabled As Boolean)
            ' Returns at once when the button already has the wanted state, so no cross-thread
            ' call is made.
            If btnButton.Enabled <> blnEnabled Then
                If btnButton.InvokeRequired Then
                    If Me.TopLevelControl IsNot Nothing AndAlso Me.TopLevelControl.IsHandleCreated Then
                        Me.TopLevelControl.Invoke(New enableUpdateButtonDelegate(AddressOf EnableUpdateButton), btnButton, blnEnabled)
                    Else
                        btnButton.Invoke(New enableUpdateButtonDelegate(AddressOf EnableUpdateButton), btnButton, blnEnabled)
                    End If
                Else
                    btnButton.Enabled = blnEnabled
                End If
            End If
        End Sub

        ''' <summary>
        ''' These getters and setters touch the control directly; the delegates beside them let
        ''' callers pass them to Invoke from another thread.
        ''' </summary>
        Public Delegate Function GetCboSelectedIndexDelegate(ByRef cbo As ComboBox) As Integer
        Public Function GetCboSelectedIndex(ByRef cbo As ComboBox) As Integer
            Return cbo.SelectedIndex
        End Function
        Public Delegate Sub SetCboSelectedIndexDelegate(ByRef cbo As ComboBox, idx As Integer)
        Public Sub SetCboSelectedIndex(ByRef cbo As ComboBox, idx As Integer)
            cbo.SelectedIndex = idx
        End Sub

        Public Delegate Function GetTabSelectedIndexDelegate(ByRef tab As DevExpress.XtraTab.XtraTabControl) As Integer
        ''' <summary>
        ''' Attemps to get the selected tab when a modeless popup (e.g. secsearch) is opened.
        ''' Used in cmdAssetInfo_Click in order to set the correct Tab object (e.g. fx) that will be used to open the modeless popup.
        ''' </summary>
        ''' <param name="tab"></param>
        Public Function GetTabSelectedIndex(ByRef tab As DevExpress.XtraTab.XtraTabControl) As Integer
            ' From another thread the call runs again on the UI thread and the result returned by
            ' Invoke, an Object, is converted to Integer.
            If tab.InvokeRequired Then
                If Me.TopLevelControl IsNot Nothing AndAlso Me.TopLevelControl.IsHandleCreated Then
                    Return Me.TopLevelControl.Invoke(New GetTabSelectedIndexDelegate(AddressOf GetTabSelectedIndex), tab)
                Else
                    Return tab.Invoke(New GetTabSelectedIndexDelegate(AddressOf GetTabSelectedIndex), tab)
                End If

            End If
            Return tab.SelectedTabPageIndex
        End Function

        Public Delegate Sub SetTabSelectedIndexDelegate(ByRef tab As DevExpress.XtraTab.XtraTabControl, selIndex As Integer)

        Public Sub SetTabSelectedIndex(ByRef tab As DevExpress.XtraTab.XtraTabControl, selIndex As Integer)
            tab.SelectedTabPageIndex = selIndex
        End Sub

        Public Delegate Sub SetLabelTextDelegate(ByRef lbl As Label, strText As String)
        Public Sub SetLabelText(ByRef lbl As Label, strText As String)
            lbl.Text = strText
        End Sub

        Public Delegate Sub SetLabelTagDelegate(ByRef lbl As Label, iTag As Integer)
        Public Sub SetLabelTag(ByRef lbl As Label, iTag As Integer)
            lbl.Tag = iTag
        End Sub

        Private Delegate Function GetLabelTextDelegate(ByRef lbl As Label) As String
        Private Function GetLabelText(ByRef lbl As Label) As String
            Return lbl.Text
        End Function

        ''' <summary>
        ''' Base forms have no tooltip text for any cell; derived forms override it.
        ''' </summary>
        Public Overridable Function GetToolTipText(rowID As Integer, colIndex As Integer) As String
            Return ""
        End Function


        ''' <summary>
        ''' The selector is wired to the application object, the given tooltip and this form's
        ''' message box.
        ''' </summary>
        Public Sub InitializeAccountSelector(ByRef AccountSelector As Controls.PTAccountSelector, ByRef tooltip As ToolTip)

            AccountSelector.Initialize(Main.ptApplication, tooltip, mMsgBox)

        End Sub

        ''' <summary>
        ''' Shown without being modal, owned by the main form, and kept above other windows.
        ''' </summary>
        Public Sub ShowNonModalOnTop()
            Me.TopMost = True
            Me.Show(Main.mainForm)
        End Sub

        ''' <summary>
        ''' Base forms have no tooltip; derived forms that have one return it here.
        ''' </summary>
        Public Overridable ReadOnly Property FormToolTip() As ToolTip
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Each focus change is reported to the application before the GotFocus event is raised.
        ''' </summary>
        Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
            ' record which screen gets focus as a user operability indicator
            Main.ptApplication.RecordFormFocus(Me)
            MyBase.OnGotFocus(e)
        End Sub

    End Class

End Namespace
