' Holds the title-bar fill and font settings for dock windows in three placements: auto-hide,
' docked and floating. Each placement has a selected and an unselected PTRadControlFillStyleData,
' and the class fills them with fixed defaults. Initialize only creates objects and sets values
' that are missing, so anything already present on the six public fields survives the call, and a
' second call changes nothing. Reset first calls Initialize so that every nested font and colour
' object exists, then overwrites every setting with the same defaults by calling SetFrom on the
' existing font and colour objects instead of assigning new ones.
Imports Telerik.WinControls
Imports ProTrader.Config

Namespace workspace

    ''' <summary>
    ''' The public fields have no constructor or initializer, so they start as Nothing on a new
    ''' instance, and Initialize or Reset must run before any nested value is read.
    ''' </summary>
    Public Class PTDockWindowTitleBarStyle
        Implements IPTStyle

        ''' <summary>
        ''' Fills gaps field by field: a null object is created, a Nullable without a value gets its
        ''' default, and anything already set is left alone. For example, a gradientAngle already
        ''' holding 0 stays 0 here, while Reset would turn it into 90.
        ''' </summary>
        Public Sub Initialize() Implements IPTStyle.Initialize
            ' The container must exist before its font and other members are inspected, because
            ' the checks that follow dereference it without further guards.
            If autoHideSelectedStyle Is Nothing Then
                autoHideSelectedStyle = New PTRadControlFillStyleData
            End If

            ' The text colour is set whenever it is missing, also for a font that is already present,
            ' since Reset calls SetFrom on it.
            If autoHideSelectedStyle.font Is Nothing Then
                ' A fresh PTXmlFont is filled from a Segoe UI 8.25 point regular font. A font
                ' object that already exists is not touched, so a stored face or size is
                ' preserved.
                autoHideSelectedStyle.font = New PTXmlFont
                autoHideSelectedStyle.font.SetFrom(New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(1, Byte)))
            End If
            If autoHideSelectedStyle.font.foreColor Is Nothing Then autoHideSelectedStyle.font.foreColor = New PTXmlColor(255, 80, 80, 80)

            ' Auto-hide selected uses a linear gradient at 90 degrees with two colours, while the
            ' docked and floating styles below use four.
            If Not autoHideSelectedStyle.gradientStyle.HasValue Then
                autoHideSelectedStyle.gradientStyle = GradientStyles.Linear
            End If

            If Not autoHideSelectedStyle.gradientAngle.HasValue Then
                autoHideSelectedStyle.gradientAngle = 90
            End If

            If Not autoHideSelectedStyle.numberOfColors.HasValue Then
                autoHideSelectedStyle.numberOfColors = 2
            End If

            ' Both stop positions get defaults even though only two colours are configured, so
            ' every Nullable on the object holds a value once Initialize returns, whatever colour
            ' count is chosen later.
            If Not autoHideSelectedStyle.gradientPercentage.HasValue Then
                autoHideSelectedStyle.gradientPercentage = 0.5F
            End If

            If Not autoHideSelectedStyle.gradientPercentage2.HasValue Then
                autoHideSelectedStyle.gradientPercentage2 = 0.666F
            End If

            ' All four back colours are created, backColor3 and backColor4 included, because Reset
            ' calls SetFrom on each of them and would fail on Nothing.
            If autoHideSelectedStyle.backColor Is Nothing Then
                autoHideSelectedStyle.backColor = New PTXmlColor(255, 247, 247, 247)
            End If

            If autoHideSelectedStyle.backColor2 Is Nothing Then
                autoHideSelectedStyle.backColor2 = New PTXmlColor(255, 204, 209, 220)
            End If

            ' backColor3 and backColor4 take their defaults from System.Drawing.SystemColors
            ' rather than from fixed numbers like the first two.
            If autoHideSelectedStyle.backColor3 Is Nothing Then
                autoHideSelectedStyle.backColor3 = New PTXmlColor(System.Drawing.SystemColors.ControlDark)
            End If

            If autoHideSelectedStyle.backColor4 Is Nothing Then
                autoHideSelectedStyle.backColor4 = New PTXmlColor(System.Drawing.SystemColors.ControlLightLight)
            End If
            ' Auto-hide unselected matches the selected block in font, angle, colour count and
            ' stops, but differs in its fill: a Solid style, a Transparent first back colour and
            ' SystemColors.Control second.
            If autoHideUnselectedStyle Is Nothing Then
                autoHideUnselectedStyle = New PTRadControlFillStyleData
            End If

            If autoHideUnselectedStyle.font Is Nothing Then
                autoHideUnselectedStyle.font = New PTXmlFont
                autoHideUnselectedStyle.font.SetFrom(New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(1, Byte)))
            End If
            If autoHideUnselectedStyle.font.foreColor Is Nothing Then autoHideUnselectedStyle.font.foreColor = New PTXmlColor(255, 80, 80, 80)

            If Not autoHideUnselectedStyle.gradientStyle.HasValue Then
                ' This is the only style given Solid instead of Linear, both here and in Reset.
                ' The angle, colour count and stops are still filled so the object stays complete
                ' if its style is changed to a gradient later.
                autoHideUnselectedStyle.gradientStyle = GradientStyles.Solid
            End If

            If Not autoHideUnselectedStyle.gradientAngle.HasValue Then autoHideUnselectedStyle.gradientAngle = 90

            If Not autoHideUnselectedStyle.numberOfColors.HasValue Then
                autoHideUnselectedStyle.numberOfColors = 2
            End If

            If Not autoHideUnselectedStyle.gradientPercentage.HasValue Then
                autoHideUnselectedStyle.gradientPercentage = 0.5F
            End If
            If Not autoHideUnselectedStyle.gradientPercentage2.HasValue Then
                autoHideUnselectedStyle.gradientPercentage2 = 0.666F
            End If

            If autoHideUnselectedStyle.backColor Is Nothing Then
                autoHideUnselectedStyle.backColor = New PTXmlColor(System.Drawing.Color.Transparent)
            End If

            If autoHideUnselectedStyle.backColor2 Is Nothing Then
                autoHideUnselectedStyle.backColor2 = New PTXmlColor(System.Drawing.SystemColors.Control)
            End If

            If autoHideUnselectedStyle.backColor3 Is Nothing Then
                autoHideUnselectedStyle.backColor3 = New PTXmlColor(System.Drawing.SystemColors.ControlDark)
            End If

            If autoHideUnselectedStyle.backColor4 Is Nothing Then
                autoHideUnselectedStyle.backColor4 = New PTXmlColor(System.Drawing.SystemColors.ControlLightLight)
            End If

            ' Docked selected and floating selected receive identical defaults, as do docked
            ' unselected and floating unselected. Changing one of these values means editing it
            ' for both placements and in both this method and Reset.
            If dockedSelectedStyle Is Nothing Then
                dockedSelectedStyle = New PTRadControlFillStyleData
            End If

            If dockedSelectedStyle.font Is Nothing Then
                dockedSelectedStyle.font = New PTXmlFont
                dockedSelectedStyle.font.SetFrom(New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(1, Byte)))
            End If
            If dockedSelectedStyle.font.foreColor Is Nothing Then dockedSelectedStyle.font.foreColor = New PTXmlColor(255, 80, 80, 80)

            If Not dockedSelectedStyle.gradientStyle.HasValue Then
                dockedSelectedStyle.gradientStyle = GradientStyles.Linear
            End If

            ' numberOfColors is 4 for every docked and floating style, against 2 for both
            ' auto-hide styles.
            If Not dockedSelectedStyle.numberOfColors.HasValue Then
                dockedSelectedStyle.numberOfColors = 4
            End If

            If Not dockedSelectedStyle.gradientAngle.HasValue Then
                dockedSelectedStyle.gradientAngle = 90
            End If

            ' The two stops stay in order, with the first below the second (0.1070615 <
            ' 0.2118451), and both lie between 0 and 1. A maintainer who edits one should keep
            ' that ordering.
            If Not dockedSelectedStyle.gradientPercentage.HasValue Then
                dockedSelectedStyle.gradientPercentage = 0.1070615
            End If

            If Not dockedSelectedStyle.gradientPercentage2.HasValue Then
                dockedSelectedStyle.gradientPercentage2 = 0.2118451
            End If

            ' Of the four selected colours, the last slot holds the lightest value, 233,238,247,
            ' after three darker greys that step down from 211,213,217 to 194,199,206.
            If dockedSelectedStyle.backColor Is Nothing Then
                dockedSelectedStyle.backColor = New PTXmlColor(255, 211, 213, 217)
            End If

            If dockedSelectedStyle.backColor2 Is Nothing Then
                dockedSelectedStyle.backColor2 = New PTXmlColor(255, 205, 207, 211)
            End If

            If dockedSelectedStyle.backColor3 Is Nothing Then
                dockedSelectedStyle.backColor3 = New PTXmlColor(255, 194, 199, 206)
            End If

            If dockedSelectedStyle.backColor4 Is Nothing Then
                dockedSelectedStyle.backColor4 = New PTXmlColor(255, 233, 238, 247)
            End If

            ' Docked unselected shares the font, gradient style, angle, colour count and stops of
            ' docked selected; only the four back colours differ, all lighter than their selected
            ' counterparts.
            If dockedUnselectedStyle Is Nothing Then
                dockedUnselectedStyle = New PTRadControlFillStyleData
            End If

            If dockedUnselectedStyle.font Is Nothing Then
                dockedUnselectedStyle.font = New PTXmlFont
                dockedUnselectedStyle.font.SetFrom(New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(1, Byte)))
            End If
            If dockedUnselectedStyle.font.foreColor Is Nothing Then dockedUnselectedStyle.font.foreColor = New PTXmlColor(255, 80, 80, 80)

            If Not dockedUnselectedStyle.gradientStyle.HasValue Then
                dockedUnselectedStyle.gradientStyle = GradientStyles.Linear
            End If

            If Not dockedUnselectedStyle.gradientAngle.HasValue Then
                dockedUnselectedStyle.gradientAngle = 90
            End If

            If Not dockedUnselectedStyle.numberOfColors.HasValue Then
                dockedUnselectedStyle.numberOfColors = 4
            End If

            If Not dockedUnselectedStyle.gradientPercentage.HasValue Then
                dockedUnselectedStyle.gradientPercentage = 0.1070615
            End If

            If Not dockedUnselectedStyle.gradientPercentage2.HasValue Then
                dockedUnselectedStyle.gradientPercentage2 = 0.2118451
            End If

            If dockedUnselectedStyle.backColor Is Nothing Then
                dockedUnselectedStyle.backColor = New PTXmlColor(255, 243, 244, 245)
            End If

            If dockedUnselectedStyle.backColor2 Is Nothing Then
                dockedUnselectedStyle.backColor2 = New PTXmlColor(255, 231, 232, 234)
            End If

            ' backColor2 and backColor3 get the same value, 231,232,234, in both unselected
            ' styles, so two adjacent colour slots are identical.
            If dockedUnselectedStyle.backColor3 Is Nothing Then
                dockedUnselectedStyle.backColor3 = New PTXmlColor(255, 231, 232, 234)
            End If

            If dockedUnselectedStyle.backColor4 Is Nothing Then
                dockedUnselectedStyle.backColor4 = New PTXmlColor(255, 244, 247, 251)
            End If

            ' Floating selected repeats the docked selected defaults value for value.
            If floatingSelectedStyle Is Nothing Then
                floatingSelectedStyle = New PTRadControlFillStyleData
            End If

            If floatingSelectedStyle.font Is Nothing Then
                floatingSelectedStyle.font = New PTXmlFont
                floatingSelectedStyle.font.SetFrom(New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(1, Byte)))
            End If
            If floatingSelectedStyle.font.foreColor Is Nothing Then floatingSelectedStyle.font.foreColor = New PTXmlColor(255, 80, 80, 80)

            If Not floatingSelectedStyle.gradientStyle.HasValue Then
                floatingSelectedStyle.gradientStyle = GradientStyles.Linear
            End If

            If Not floatingSelectedStyle.gradientAngle.HasValue Then
                floatingSelectedStyle.gradientAngle = 90
            End If

            If Not floatingSelectedStyle.numberOfColors.HasValue Then
                floatingSelectedStyle.numberOfColors = 4
            End If

            If Not floatingSelectedStyle.gradientPercentage.HasValue Then
                floatingSelectedStyle.gradientPercentage = 0.1070615
            End If

            If Not floatingSelectedStyle.gradientPercentage2.HasValue Then
                floatingSelectedStyle.gradientPercentage2 = 0.2118451
            End If

            If floatingSelectedStyle.backColor Is Nothing Then
                floatingSelectedStyle.backColor = New PTXmlColor(255, 211, 213, 217)
            End If

            If floatingSelectedStyle.backColor2 Is Nothing Then
                floatingSelectedStyle.backColor2 = New PTXmlColor(255, 205, 207, 211)
            End If

            If floatingSelectedStyle.backColor3 Is Nothing Then
                floatingSelectedStyle.backColor3 = New PTXmlColor(255, 194, 199, 206)
            End If

            If floatingSelectedStyle.backColor4 Is Nothing Then
                floatingSelectedStyle.backColor4 = New PTXmlColor(255, 233, 238, 247)
            End If

            ' Floating unselected repeats the docked unselected defaults value for value.
            If floatingUnselectedStyle Is Nothing Then
                floatingUnselectedStyle = New PTRadControlFillStyleData
            End If

            If floatingUnselectedStyle.font Is Nothing Then
                floatingUnselectedStyle.font = New PTXmlFont
                floatingUnselectedStyle.font.SetFrom(New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(1, Byte)))
            End If
            If floatingUnselectedStyle.font.foreColor Is Nothing Then floatingUnselectedStyle.font.foreColor = New PTXmlColor(255, 80, 80, 80)

            If Not floatingUnselectedStyle.gradientStyle.HasValue Then
                floatingUnselectedStyle.gradientStyle = GradientStyles.Linear
            End If

            If Not floatingUnselectedStyle.gradientAngle.HasValue Then
                floatingUnselectedStyle.gradientAngle = 90
            End If

            If Not floatingUnselectedStyle.numberOfColors.HasValue Then
                floatingUnselectedStyle.numberOfColors = 4
            End If

            If Not floatingUnselectedStyle.gradientPercentage.HasValue Then
                floatingUnselectedStyle.gradientPercentage = 0.1070615
            End If

            If Not floatingUnselectedStyle.gradientPercentage2.HasValue Then
                floatingUnselectedStyle.gradientPercentage2 = 0.2118451
            End If

            If floatingUnselectedStyle.backColor Is Nothing Then
                floatingUnselectedStyle.backColor = New PTXmlColor(255, 243, 244, 245)
            End If

            If floatingUnselectedStyle.backColor2 Is Nothing Then
                floatingUnselectedStyle.backColor2 = New PTXmlColor(255, 231, 232, 234)
            End If

            If floatingUnselectedStyle.backColor3 Is Nothing Then
                floatingUnselectedStyle.backColor3 = New PTXmlColor(255, 231, 232, 234)
            End If

            ' Once this last check has run, all six styles and every nested font, colour and
            ' Nullable are non-null, which is the state Reset depends on.
            If floatingUnselectedStyle.backColor4 Is Nothing Then
                floatingUnselectedStyle.backColor4 = New PTXmlColor(255, 244, 247, 251)
            End If

        End Sub

        ''' <summary>
        ''' Restores every setting to its default regardless of what was stored, where Initialize
        ''' only fills gaps.
        ''' </summary>
        Public Sub Reset() Implements IPTStyle.Reset
            ' Must run first: it guarantees that each style, its font, the font's foreColor and
            ' all four back colours exist, since every line below calls SetFrom on them without
            ' checking for Nothing.
            Initialize()
            'autoHideSelectedStyle
            autoHideSelectedStyle.font.SetFrom(New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(1, Byte)))
            ' The font colour is reset separately from the font, through SetFrom on the existing
            ' foreColor object, using the same four numbers Initialize passes to the PTXmlColor
            ' constructor.
            autoHideSelectedStyle.font.foreColor.SetFrom(255, 80, 80, 80)
            ' Nullable settings are assigned directly, so a plain value replaces whatever was
            ' there, including a deliberately stored non-default such as an angle of 0.
            autoHideSelectedStyle.gradientStyle = GradientStyles.Linear
            autoHideSelectedStyle.gradientAngle = 90
            autoHideSelectedStyle.numberOfColors = 2
            ' These are the same stops Initialize gives auto-hide, written here without the F
            ' suffix.
            autoHideSelectedStyle.gradientPercentage = 0.5
            autoHideSelectedStyle.gradientPercentage2 = 0.666
            autoHideSelectedStyle.backColor.SetFrom(255, 247, 247, 247)
            autoHideSelectedStyle.backColor2.SetFrom(255, 204, 209, 220)
            ' The system colours are read again each time Reset runs, so these two slots take
            ' whatever SystemColors.ControlDark and ControlLightLight return at that moment.
            autoHideSelectedStyle.backColor3.SetFrom(System.Drawing.SystemColors.ControlDark)
            autoHideSelectedStyle.backColor4.SetFrom(System.Drawing.SystemColors.ControlLightLight)
            'autoHideUnselectedStyle
            autoHideUnselectedStyle.font.SetFrom(New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(1, Byte)))
            autoHideUnselectedStyle.font.foreColor.SetFrom(255, 80, 80, 80)
            ' Solid must stay in step with Initialize, or a reset auto-hide unselected style would
            ' differ from a freshly created one.
            autoHideUnselectedStyle.gradientStyle = GradientStyles.Solid
            autoHideUnselectedStyle.gradientAngle = 90
            autoHideUnselectedStyle.numberOfColors = 2
            autoHideUnselectedStyle.gradientPercentage = 0.5
            autoHideUnselectedStyle.gradientPercentage2 = 0.666
            ' Transparent and SystemColors.Control repeat the Initialize defaults for the first
            ' two unselected auto-hide colours.
            autoHideUnselectedStyle.backColor.SetFrom(System.Drawing.Color.Transparent)
            autoHideUnselectedStyle.backColor2.SetFrom(System.Drawing.SystemColors.Control)
            autoHideUnselectedStyle.backColor3.SetFrom(System.Drawing.SystemColors.ControlDark)
            autoHideUnselectedStyle.backColor4.SetFrom(System.Drawing.SystemColors.ControlLightLight)
            'dockedSelectedStyle
            dockedSelectedStyle.font.SetFrom(New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(1, Byte)))
            dockedSelectedStyle.font.foreColor.SetFrom(255, 80, 80, 80)
            dockedSelectedStyle.gradientStyle = GradientStyles.Linear
            dockedSelectedStyle.numberOfColors = 4
            dockedSelectedStyle.gradientAngle = 90
            ' These stop values must equal those in Initialize's docked block, or a reset style
            ' would differ from a newly initialized one.
            dockedSelectedStyle.gradientPercentage = 0.1070615
            dockedSelectedStyle.gradientPercentage2 = 0.2118451
            dockedSelectedStyle.backColor.SetFrom(255, 211, 213, 217)
            dockedSelectedStyle.backColor2.SetFrom(255, 205, 207, 211)
            dockedSelectedStyle.backColor3.SetFrom(255, 194, 199, 206)
            dockedSelectedStyle.backColor4.SetFrom(255, 233, 238, 247)
            'dockedUnselectedStyle
            dockedUnselectedStyle.font.SetFrom(New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(1, Byte)))
            dockedUnselectedStyle.font.foreColor.SetFrom(255, 80, 80, 80)
            dockedUnselectedStyle.gradientStyle = GradientStyles.Linear
            dockedUnselectedStyle.gradientAngle = 90
            dockedUnselectedStyle.numberOfColors = 4
            dockedUnselectedStyle.gradientPercentage = 0.1070615
            dockedUnselectedStyle.gradientPercentage2 = 0.2118451
            ' Unselected docked colours, with the repeated 231,232,234 in the second and third
            ' slots, matching Initialize.
            dockedUnselectedStyle.backColor.SetFrom(255, 243, 244, 245)
            dockedUnselectedStyle.backColor2.SetFrom(255, 231, 232, 234)
            dockedUnselectedStyle.backColor3.SetFrom(255, 231, 232, 234)
            dockedUnselectedStyle.backColor4.SetFrom(255, 244, 247, 251)
            'floatingSelectedStyle
            floatingSelectedStyle.font.SetFrom(New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(1, Byte)))
            floatingSelectedStyle.font.foreColor.SetFrom(255, 80, 80, 80)
            floatingSelectedStyle.gradientStyle = GradientStyles.Linear
            floatingSelectedStyle.numberOfColors = 4
            floatingSelectedStyle.gradientAngle = 90
            floatingSelectedStyle.gradientPercentage = 0.1070615
            floatingSelectedStyle.gradientPercentage2 = 0.2118451
            ' Floating selected colours, kept identical to the docked selected ones above.
            floatingSelectedStyle.backColor.SetFrom(255, 211, 213, 217)
            floatingSelectedStyle.backColor2.SetFrom(255, 205, 207, 211)
            floatingSelectedStyle.backColor3.SetFrom(255, 194, 199, 206)
            floatingSelectedStyle.backColor4.SetFrom(255, 233, 238, 247)
            'floatingUnselectedStyle
            floatingUnselectedStyle.font.SetFrom(New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(1, Byte)))
            floatingUnselectedStyle.font.foreColor.SetFrom(255, 80, 80, 80)
            floatingUnselectedStyle.gradientStyle = GradientStyles.Linear
            floatingUnselectedStyle.gradientAngle = 90
            floatingUnselectedStyle.numberOfColors = 4
            floatingUnselectedStyle.gradientPercentage = 0.1070615
            floatingUnselectedStyle.gradientPercentage2 = 0.2118451
            ' Floating unselected colours, kept identical to the docked unselected ones and to
            ' Initialize's floating unselected block.
            floatingUnselectedStyle.backColor.SetFrom(255, 243, 244, 245)
            floatingUnselectedStyle.backColor2.SetFrom(255, 231, 232, 234)
            floatingUnselectedStyle.backColor3.SetFrom(255, 231, 232, 234)
            floatingUnselectedStyle.backColor4.SetFrom(255, 244, 247, 251)
        End Sub

        ''' <summary>
        ''' Title-bar fills for auto-hide windows in the selected and unselected states; both fields
        ''' are Nothing until Initialize or Reset runs.
        ''' </summary>
        Public autoHideSelectedStyle As PTRadControlFillStyleData
        Public autoHideUnselectedStyle As PTRadControlFillStyleData

        ''' <summary>
        ''' Title-bar fills for docked windows, filled with the same defaults as the floating pair.
        ''' </summary>
        Public dockedSelectedStyle As PTRadControlFillStyleData
        Public dockedUnselectedStyle As PTRadControlFillStyleData

        ''' <summary>
        ''' These fields are public and can be reassigned, so a caller may supply another
        ''' PTRadControlFillStyleData. Initialize keeps a supplied object and only fills its missing
        ''' members, while Reset overwrites all of them.
        ''' </summary>
        Public floatingSelectedStyle As PTRadControlFillStyleData
        Public floatingUnselectedStyle As PTRadControlFillStyleData

    End Class

End Namespace
