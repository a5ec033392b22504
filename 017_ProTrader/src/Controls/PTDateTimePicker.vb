' Customizes a Telerik RadDateTimePicker by reaching into its element tree. The constructor
' locates the border, the arrow button, the drop-down popup, the calendar and its navigation,
' footer and day-table elements. It then rebuilds the footer so the today button sits in a stack
' panel after a placeholder label. ApplyStyle paints these parts from the color fields, mouse
' handlers swap border colors on hover, and the render handler hides dates after MaxDate and keeps
' only the current value selected. The placeholder width is computed on the first calendar paint,
' and again after each language update, to center the today button.
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls.Layouts

Namespace Controls
Partial Public Class PTDateTimePicker
    Inherits RadDateTimePicker
    Private WithEvents m_calendar As RadCalendar
    Private WithEvents m_todayButton As RadButtonElement
    Private WithEvents m_arrowButton As RadDateTimePickerArrowButtonElement
    Private ReadOnly m_dateTimePickerBorderElement As BorderPrimitive
    Private ReadOnly m_leftPlaceholderLabel As RadLabelElement = New RadLabelElement() With {.AutoSize = False}
    ''' <summary>
    ''' Set when the footer needs re-centering; the next calendar paint consumes it.
    ''' </summary>
    Private m_repositionTodayButton As Boolean = True
    Private ReadOnly m_popupControl As RadDateTimePickerDropDown
    Private ReadOnly m_calendarElement As RadCalendarElement
    Private ReadOnly m_navigationElement As CalendarNavigationElement
    Private ReadOnly m_statusElement As CalendarStatusElement
    Private ReadOnly m_contentElement As CalendarTableElement
    ''' <summary>
    ''' Read by ApplyStyle and the hover handlers; changes show on the next ApplyStyle call or
    ''' hover.
    ''' </summary>
    Dim datePickerUnselectedBorderColor As Color = SystemColors.ButtonShadow
    Dim datePickerSelectedBorderColor As Color = Color.Blue
    Dim datePickerArrowButtonBackColor As Color = SystemColors.ControlLight
    Dim headerForeColor As Color = Color.Black
    Dim headerBackColor As Color = Color.White
    Dim borderColor As Color = Color.Black
    Dim dayCellForeColor As Color = Color.Black
    Dim contentBackColor As Color = Color.White
    Dim todayButtonForeColor As Color = Color.Black
    Dim todayButtonBackColor As Color = SystemColors.ButtonFace
    Dim todayButtonUnselectedBorderColor As Color = SystemColors.ButtonShadow
    Dim todayButtonSelectedBorderColor As Color = Color.Blue
    Dim footerForeColor As Color = Color.Black
    Dim footerBackColor As Color = Color.White
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Parts are found by type and, where a name is given, by class name in the picker's
        ' element tree.
        m_dateTimePickerBorderElement = Me.DateTimePickerElement.GetChildByTypeAndClass(Of BorderPrimitive)("DateTimePickerBorder")
        Dim dataContainer As DockLayoutPanel = Me.DateTimePickerElement.GetFirstChildByType(Of DockLayoutPanel)()
        m_arrowButton = dataContainer.GetChildByTypeAndClass(Of RadDateTimePickerArrowButtonElement)("ArrowButton")
        Dim pickerHandler As RadDateTimePickerCalendar = TryCast(Me.DateTimePickerElement.GetCurrentBehavior(), RadDateTimePickerCalendar)
        m_popupControl = pickerHandler.PopupControl
        m_calendar = pickerHandler.Calendar
        m_calendarElement = m_calendar.CalendarElement
        m_todayButton = m_calendar.TodayButton
        m_navigationElement = m_calendarElement.CalendarNavigationElement
        m_statusElement = m_calendarElement.CalendarStatusElement

        m_contentElement = TryCast(m_calendarElement.CalendarVisualElement, MonthViewElement).TableElement

        m_calendar.ShowFooter = True
        ' The footer's own children are removed so that the stack panel added below is its only
        ' content.
        m_statusElement.Children.Clear()

        m_todayButton.StretchHorizontally = False
        ' The today button stops stretching, so its width follows its text; the label before it
        ' takes the left-hand space that ResizePlaceholderLabel sets later.
        Dim todayButtonFooterContainer As StackLayoutPanel = New StackLayoutPanel() With {.StretchHorizontally = True, .StretchVertically = False}

        todayButtonFooterContainer.Children.Add(m_leftPlaceholderLabel)
        todayButtonFooterContainer.Children.Add(m_todayButton)
        m_statusElement.Children.Add(todayButtonFooterContainer)
        ' The handler is attached only if the workspace exists when the control is built;
        ' otherwise language updates do not reach this picker.
        If Main.Main.workspace IsNot Nothing Then AddHandler Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        ApplyStyle()
    End Sub
    Public Sub ApplyStyle()
        Me.m_dateTimePickerBorderElement.ForeColor = Me.datePickerUnselectedBorderColor
        Me.m_arrowButton.Border.ForeColor = Me.datePickerUnselectedBorderColor
        Me.m_arrowButton.Fill.GradientStyle = Telerik.WinControls.GradientStyles.Solid
        Me.m_arrowButton.Fill.BackColor = Me.datePickerArrowButtonBackColor
        ' Only the day cells present at the time of the call are recolored.
        For Each calendarCell As CalendarCellElement In Me.m_contentElement.Children
            calendarCell.ForeColor = Me.dayCellForeColor
        Next
        Me.m_contentElement.BackColor = Me.contentBackColor
        Me.m_calendarElement.BackColor = Me.contentBackColor
        Me.m_navigationElement.ForeColor = Me.headerForeColor
        Me.m_navigationElement.BackColor = Me.headerBackColor
        Me.m_navigationElement.BorderGradientStyle = Telerik.WinControls.GradientStyles.Solid
        Me.m_navigationElement.BorderBoxStyle = Telerik.WinControls.BorderBoxStyle.FourBorders
        Me.m_navigationElement.BorderBottomColor = Me.borderColor
        Me.m_navigationElement.BorderLeftWidth = 0
        Me.m_navigationElement.BorderRightWidth = 0
        Me.m_navigationElement.BorderTopWidth = 0
        ' Of the four borders only the bottom one shows, one pixel wide, drawing a line between
        ' header and days.
        Me.m_navigationElement.BorderBottomWidth = 1
        Me.m_statusElement.ForeColor = Me.footerForeColor
        Me.m_statusElement.BackColor = Me.footerBackColor
        Me.m_todayButton.ButtonFillElement.GradientStyle = Telerik.WinControls.GradientStyles.Solid
        Me.m_todayButton.ButtonFillElement.BackColor = Me.todayButtonBackColor
        Me.m_todayButton.BorderElement.ForeColor = Me.todayButtonUnselectedBorderColor
        Me.m_todayButton.ForeColor = Me.todayButtonForeColor
    End Sub
    Public Property CalendarDayNameFormat As DayNameFormat = DayNameFormat.Short
    Public Property CalendarTitleFormat As String = "MMMM yyyy"
    Public Property AllowFutureDates As Boolean = True

    ''' <summary>
    ''' Formats are copied to the calendar on every opening, so changes to these properties show the
    ''' next time the popup opens; the popup is also made non-resizable.
    ''' </summary>
    Protected Overrides Sub OnOpened(ByVal e As EventArgs)
        Me.m_calendar.TitleFormat = Me.CalendarTitleFormat
        Me.m_calendar.DayNameFormat = Me.CalendarDayNameFormat
        Me.m_popupControl.SizingMode = SizingMode.None
        MyBase.OnOpened(e)
    End Sub

    ''' <summary>
    ''' Element sizes are known only after layout, so centering waits for a paint and then clears
    ''' the flag so it runs once per request.
    ''' </summary>
    Private Sub OnCalendarPaint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles m_calendar.Paint
        If Me.m_repositionTodayButton Then
            ResizePlaceholderLabel()
            Me.m_repositionTodayButton = False
        End If
    End Sub

    ''' <summary>
    ''' With AllowFutureDates off, days after MaxDate, comparing dates only, are hidden. Other cells
    ''' are deselected unless their date equals Value's date, so only the chosen date shows as
    ''' selected.
    ''' </summary>
    Private Sub OnCalendarElementRender(ByVal sender As Object, ByVal e As RenderElementEventArgs) Handles m_calendar.ElementRender
        If Not AllowFutureDates AndAlso e.Day.Date > MaxDate.Date Then
            e.Element.Visibility = Telerik.WinControls.ElementVisibility.Hidden
            Return
        End If
        Dim cellElement As CalendarCellElement = TryCast(e.Element, CalendarCellElement)
        If cellElement IsNot Nothing AndAlso cellElement.Date.Date <> Me.Value.Date Then
            cellElement.Selected = False
        End If
    End Sub

    Private Sub OnTodayButtonMouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_todayButton.MouseEnter
        Me.m_todayButton.BorderElement.ForeColor = Me.todayButtonSelectedBorderColor
    End Sub

    Private Sub OnTodayButtonMouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles m_todayButton.MouseLeave
        Me.m_todayButton.BorderElement.ForeColor = Me.todayButtonUnselectedBorderColor
    End Sub

    ''' <summary>
    ''' Sets the value to MaxDate rather than to the current date.
    ''' </summary>
    Private Sub OnTodayButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_todayButton.Click
        Me.Value = Me.MaxDate
    End Sub

    Private Sub OnArrowButtonMouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles m_arrowButton.MouseEnter
        Me.m_arrowButton.Border.ForeColor = Me.datePickerSelectedBorderColor
    End Sub

    Private Sub OnArrowButtonMouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles m_arrowButton.MouseLeave
        Me.m_arrowButton.Border.ForeColor = Me.datePickerUnselectedBorderColor
    End Sub
    ''' <summary>
    ''' The button text and the culture change, so the footer is flagged for re-centering on the
    ''' next paint.
    ''' </summary>
    Private Sub UpdateLanguage()
        m_repositionTodayButton = True
        m_todayButton.Text = Main.Main.Strings.GetValue("today.titlecase")
        Me.DateTimePickerElement.Culture = Main.Main.ptApplication.CurrentPTPCulture
    End Sub

    ''' <summary>
    ''' Left width = (footer width - button width) / 2 - button left margin, with the footer's
    ''' height. Example: footer 200, button 60, margin 4 gives 66. CInt rounds halves to even, so a
    ''' footer of 201 gives 66.5, which becomes 66.
    ''' </summary>
    Private Sub ResizePlaceholderLabel()
        Dim y As Integer = m_statusElement.Size.Height
        Dim x As Integer = m_statusElement.Size.Width
        Dim x1 As Integer = m_todayButton.Size.Width
        Dim x2 As Integer = m_todayButton.Margin.Left

        m_leftPlaceholderLabel.Size = New Size(CInt((x - x1) / 2 - x2), y)
    End Sub
End Class
End Namespace
