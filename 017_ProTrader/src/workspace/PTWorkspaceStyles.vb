' Holds the colour and font settings for the workspace UI and restores them to built-in defaults.
' PTWorkspaceStyles gathers one style object per screen area, including PTCalendarStyle, and each
' follows the IPTStyle pair of Initialize and Reset. Initialize fills only members that are still
' Nothing, so values already present, such as those read back from serialized XML, are kept. Reset
' first calls Initialize so every member exists, then writes the defaults over them in place.
' After either call, PTWorkspaceStyles hands itself to the PTPresentationAdapters setters, which
' run only once all sub-styles exist and have been initialized.
Namespace workspace
Public Class PTCalendarStyle
    Implements IPTStyle

    ''' <summary>
    ''' XmlIgnore keeps the date format out of serialized output, so a loaded instance always gets
    ''' this initializer value, and Reset assigns the same string again. In .NET custom date
    ''' formatting, MMMM is the full month name, the quoted part is a literal space-dash-space, and
    ''' yyyy is the four-digit year.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public headerDateFormat As String = "MMMM' - 'yyyy"

    ''' <summary>
    ''' Public fields without XmlIgnore are written and read by XmlSerializer. A field that is
    ''' absent from the XML stays Nothing after loading, and that is the case Initialize looks for.
    ''' </summary>
    Public bodyBorderColor As PTXmlColor
    Public bodyBackgroundColor As PTXmlColor
    ''' <summary>
    ''' Header colours come as four bands named top, top-middle, bottom-middle and bottom, each with
    ''' an inner border and a background colour. Initialize and Reset carry the same default for
    ''' each field, so a changed default must be edited in both places.
    ''' </summary>
    Public headerOuterBorderColor As PTXmlColor
    Public headerTopInnerBorderColor As PTXmlColor
    Public headerTopMiddleInnerBorderColor As PTXmlColor
    Public headerBottomMiddleInnerBorderColor As PTXmlColor
    Public headerBottomInnerBorderColor As PTXmlColor
    Public headerTopBackgroundColor As PTXmlColor
    Public headerTopMiddleBackgroundColor As PTXmlColor
    Public headerBottomMiddleBackgroundColor As PTXmlColor
    Public headerBottomBackgroundColor As PTXmlColor
    Public headerBackgroundTextColor As PTXmlColor
    ''' <summary>
    ''' The plain navigation button border defaults to Color.Transparent, as do the pressed inner
    ''' border and every background icon colour.
    ''' </summary>
    Public navigationButtonBorderColor As PTXmlColor
    ''' <summary>
    ''' Hover outer and inner borders each have four bands. The top outer and top inner bands share
    ''' the default (255, 81, 111, 127) but are separate objects, so changing one leaves the other
    ''' as it is.
    ''' </summary>
    Public navigationButtonHoverTopOuterBorderColor As PTXmlColor
    Public navigationButtonHoverTopMiddleOuterBorderColor As PTXmlColor
    Public navigationButtonHoverBottomMiddleOuterBorderColor As PTXmlColor
    Public navigationButtonHoverBottomOuterBorderColor As PTXmlColor
    Public navigationButtonHoverTopInnerBorderColor As PTXmlColor
    Public navigationButtonHoverTopMiddleInnerBorderColor As PTXmlColor
    Public navigationButtonHoverBottomMiddleInnerBorderColor As PTXmlColor
    Public navigationButtonHoverBottomInnerBorderColor As PTXmlColor
    Public navigationButtonHoverTopBackgroundColor As PTXmlColor
    Public navigationButtonHoverTopMiddleBackgroundColor As PTXmlColor
    Public navigationButtonHoverBottomMiddleBackgroundColor As PTXmlColor
    Public navigationButtonHoverBottomBackgroundColor As PTXmlColor
    ''' <summary>
    ''' The pressed navigation set differs from the hover set: it has one inner border colour
    ''' instead of four, and five background bands, with
    ''' navigationButtonPressedMiddleBackgroundColor sitting between top-middle and bottom-middle.
    ''' </summary>
    Public navigationButtonPressedTopOuterBorderColor As PTXmlColor
    Public navigationButtonPressedTopMiddleOuterBorderColor As PTXmlColor
    Public navigationButtonPressedBottomMiddleOuterBorderColor As PTXmlColor
    Public navigationButtonPressedBottomOuterBorderColor As PTXmlColor
    Public navigationButtonPressedInnerBorderColor As PTXmlColor
    Public navigationButtonPressedTopBackgroundColor As PTXmlColor
    Public navigationButtonPressedTopMiddleBackgroundColor As PTXmlColor
    Public navigationButtonPressedMiddleBackgroundColor As PTXmlColor
    Public navigationButtonPressedBottomMiddleBackgroundColor As PTXmlColor
    Public navigationButtonPressedBottomBackgroundColor As PTXmlColor
    ''' <summary>
    ''' Icon colours come in pairs for the normal, hover and pressed states. By default every
    ''' foreground is white and every background is Color.Transparent.
    ''' </summary>
    Public navigationButtonForegroundIconColor As PTXmlColor
    Public navigationButtonBackgroundIconColor As PTXmlColor
    Public navigationButtonHoverForegroundIconColor As PTXmlColor
    Public navigationButtonHoverBackgroundIconColor As PTXmlColor
    Public navigationButtonPressedForegroundIconColor As PTXmlColor
    Public navigationButtonPressedBackgroundIconColor As PTXmlColor
    Public daysOfWeekBackgroundColor As PTXmlColor
    Public daysOfWeekOuterBorderColor As PTXmlColor
    Public daysOfWeekInnerBorderColor As PTXmlColor
    ''' <summary>
    ''' Day button colours cover the pressed, highlighted and selected states. Only the pressed
    ''' state has four background bands; the other two have top and bottom only.
    ''' </summary>
    Public dayButtonPressedOuterBorderColor As PTXmlColor
    Public dayButtonPressedInnerBorderColor As PTXmlColor
    Public dayButtonPressedTopBackgroundColor As PTXmlColor
    Public dayButtonPressedTopMiddleBackgroundColor As PTXmlColor
    Public dayButtonPressedBottomMiddleBackgroundColor As PTXmlColor
    Public dayButtonPressedBottomBackgroundColor As PTXmlColor
    Public dayButtonHighlightedOuterBorderColor As PTXmlColor
    Public dayButtonHighlightedInnerBorderColor As PTXmlColor
    Public dayButtonHighlightedTopBackgroundColor As PTXmlColor
    Public dayButtonHighlightedBottomBackgroundColor As PTXmlColor
    Public dayButtonSelectedOuterBorderColor As PTXmlColor
    Public dayButtonSelectedInnerBorderColor As PTXmlColor
    Public dayButtonSelectedTopBackgroundColor As PTXmlColor
    Public dayButtonSelectedBottomBackgroundColor As PTXmlColor
    Public todayBorderColor As PTXmlColor
    ''' <summary>
    ''' Fonts are PTXmlFont objects whose fontFamily and foreColor this class sets. foreColor is
    ''' itself a PTXmlColor and can be Nothing on a font read from XML.
    ''' </summary>
    Public bodyFont As PTXmlFont
    Public headerFont As PTXmlFont
    Public weekNameFont As PTXmlFont

    ''' <summary>
    ''' Each check replaces a field only when it is Nothing, so a second call to Initialize changes
    ''' nothing and never overwrites a colour that was loaded or set earlier. Afterwards no colour
    ''' field, font or font fore colour is Nothing, and Reset relies on this when it calls SetFrom
    ''' on each one.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        If bodyBorderColor Is Nothing Then
            bodyBorderColor = New PTXmlColor(255, 156, 182, 197)
        End If
        If bodyBackgroundColor Is Nothing Then
            bodyBackgroundColor = New PTXmlColor(Color.White)
        End If
        If headerOuterBorderColor Is Nothing Then
            headerOuterBorderColor = New PTXmlColor(255, 19, 28, 36)
        End If
        If headerTopInnerBorderColor Is Nothing Then
            headerTopInnerBorderColor = New PTXmlColor(255, 178, 204, 216)
        End If
        If headerTopMiddleInnerBorderColor Is Nothing Then
            headerTopMiddleInnerBorderColor = New PTXmlColor(255, 135, 178, 195)
        End If
        If headerBottomMiddleInnerBorderColor Is Nothing Then
            headerBottomMiddleInnerBorderColor = New PTXmlColor(255, 117, 164, 183)
        End If
        If headerBottomInnerBorderColor Is Nothing Then
            headerBottomInnerBorderColor = New PTXmlColor(255, 150, 195, 206)
        End If
        If headerTopBackgroundColor Is Nothing Then
            headerTopBackgroundColor = New PTXmlColor(255, 131, 171, 192)
        End If
        If headerTopMiddleBackgroundColor Is Nothing Then
            headerTopMiddleBackgroundColor = New PTXmlColor(255, 63, 126, 157)
        End If
        If headerBottomMiddleBackgroundColor Is Nothing Then
            headerBottomMiddleBackgroundColor = New PTXmlColor(255, 10, 82, 118)
        End If
        If headerBottomBackgroundColor Is Nothing Then
            headerBottomBackgroundColor = New PTXmlColor(255, 77, 149, 169)
        End If
        If headerBackgroundTextColor Is Nothing Then
            headerBackgroundTextColor = New PTXmlColor(Color.Black)
        End If
        If navigationButtonBorderColor Is Nothing Then
            navigationButtonBorderColor = New PTXmlColor(Color.Transparent)
        End If
        If navigationButtonHoverTopOuterBorderColor Is Nothing Then
            navigationButtonHoverTopOuterBorderColor = New PTXmlColor(255, 81, 111, 127)
        End If
        If navigationButtonHoverTopMiddleOuterBorderColor Is Nothing Then
            navigationButtonHoverTopMiddleOuterBorderColor = New PTXmlColor(255, 45, 87, 109)
        End If
        If navigationButtonHoverBottomMiddleOuterBorderColor Is Nothing Then
            navigationButtonHoverBottomMiddleOuterBorderColor = New PTXmlColor(255, 14, 60, 85)
        End If
        If navigationButtonHoverBottomOuterBorderColor Is Nothing Then
            navigationButtonHoverBottomOuterBorderColor = New PTXmlColor(255, 42, 84, 104)
        End If
        If navigationButtonHoverTopInnerBorderColor Is Nothing Then
            navigationButtonHoverTopInnerBorderColor = New PTXmlColor(255, 81, 111, 127)
        End If
        If navigationButtonHoverTopMiddleInnerBorderColor Is Nothing Then
            navigationButtonHoverTopMiddleInnerBorderColor = New PTXmlColor(255, 121, 165, 187)
        End If
        If navigationButtonHoverBottomMiddleInnerBorderColor Is Nothing Then
            navigationButtonHoverBottomMiddleInnerBorderColor = New PTXmlColor(255, 84, 134, 159)
        End If
        If navigationButtonHoverBottomInnerBorderColor Is Nothing Then
            navigationButtonHoverBottomInnerBorderColor = New PTXmlColor(255, 109, 154, 175)
        End If
        If navigationButtonHoverTopBackgroundColor Is Nothing Then
            navigationButtonHoverTopBackgroundColor = New PTXmlColor(255, 66, 196, 210)
        End If
        If navigationButtonHoverTopMiddleBackgroundColor Is Nothing Then
            navigationButtonHoverTopMiddleBackgroundColor = New PTXmlColor(255, 72, 132, 162)
        End If
        If navigationButtonHoverBottomMiddleBackgroundColor Is Nothing Then
            ' These two hover bands pass 0 as the first component where the bands above pass 255,
            ' and Reset repeats the same 0 values.
            navigationButtonHoverBottomMiddleBackgroundColor = New PTXmlColor(0, 72, 132, 162)
        End If
        If navigationButtonHoverBottomBackgroundColor Is Nothing Then
            navigationButtonHoverBottomBackgroundColor = New PTXmlColor(0, 72, 132, 162)
        End If
        If navigationButtonPressedTopOuterBorderColor Is Nothing Then
            navigationButtonPressedTopOuterBorderColor = New PTXmlColor(255, 40, 56, 66)
        End If
        If navigationButtonPressedTopMiddleOuterBorderColor Is Nothing Then
            navigationButtonPressedTopMiddleOuterBorderColor = New PTXmlColor(255, 26, 45, 58)
        End If
        If navigationButtonPressedBottomMiddleOuterBorderColor Is Nothing Then
            navigationButtonPressedBottomMiddleOuterBorderColor = New PTXmlColor(255, 16, 36, 50)
        End If
        If navigationButtonPressedBottomOuterBorderColor Is Nothing Then
            navigationButtonPressedBottomOuterBorderColor = New PTXmlColor(255, 27, 47, 59)
        End If
        If navigationButtonPressedInnerBorderColor Is Nothing Then
            navigationButtonPressedInnerBorderColor = New PTXmlColor(Color.Transparent)
        End If
        If navigationButtonPressedTopBackgroundColor Is Nothing Then
            navigationButtonPressedTopBackgroundColor = New PTXmlColor(255, 85, 110, 124)
        End If
        If navigationButtonPressedTopMiddleBackgroundColor Is Nothing Then
            navigationButtonPressedTopMiddleBackgroundColor = New PTXmlColor(255, 88, 127, 150)
        End If
        If navigationButtonPressedMiddleBackgroundColor Is Nothing Then
            navigationButtonPressedMiddleBackgroundColor = New PTXmlColor(255, 56, 114, 148)
        End If
        If navigationButtonPressedBottomMiddleBackgroundColor Is Nothing Then
            navigationButtonPressedBottomMiddleBackgroundColor = New PTXmlColor(255, 5, 69, 108)
        End If
        If navigationButtonPressedBottomBackgroundColor Is Nothing Then
            navigationButtonPressedBottomBackgroundColor = New PTXmlColor(255, 43, 101, 134)
        End If
        If navigationButtonForegroundIconColor Is Nothing Then
            navigationButtonForegroundIconColor = New PTXmlColor(Color.White)
        End If
        If navigationButtonBackgroundIconColor Is Nothing Then
            navigationButtonBackgroundIconColor = New PTXmlColor(Color.Transparent)
        End If
        If navigationButtonHoverForegroundIconColor Is Nothing Then
            navigationButtonHoverForegroundIconColor = New PTXmlColor(Color.White)
        End If
        If navigationButtonHoverBackgroundIconColor Is Nothing Then
            navigationButtonHoverBackgroundIconColor = New PTXmlColor(Color.Transparent)
        End If
        If navigationButtonPressedForegroundIconColor Is Nothing Then
            navigationButtonPressedForegroundIconColor = New PTXmlColor(Color.White)
        End If
        If navigationButtonPressedBackgroundIconColor Is Nothing Then
            navigationButtonPressedBackgroundIconColor = New PTXmlColor(Color.Transparent)
        End If
        If daysOfWeekBackgroundColor Is Nothing Then
            daysOfWeekBackgroundColor = New PTXmlColor(Color.White)
        End If
        If daysOfWeekOuterBorderColor Is Nothing Then
            daysOfWeekOuterBorderColor = New PTXmlColor(Color.White)
        End If
        If daysOfWeekInnerBorderColor Is Nothing Then
            daysOfWeekInnerBorderColor = New PTXmlColor(255, 224, 224, 224)
        End If
        If dayButtonPressedOuterBorderColor Is Nothing Then
            dayButtonPressedOuterBorderColor = New PTXmlColor(255, 44, 98, 139)
        End If
        If dayButtonPressedInnerBorderColor Is Nothing Then
            dayButtonPressedInnerBorderColor = New PTXmlColor(255, 158, 176, 186)
        End If
        If dayButtonPressedTopBackgroundColor Is Nothing Then
            dayButtonPressedTopBackgroundColor = New PTXmlColor(255, 169, 222, 251)
        End If
        If dayButtonPressedTopMiddleBackgroundColor Is Nothing Then
            dayButtonPressedTopMiddleBackgroundColor = New PTXmlColor(255, 152, 208, 237)
        End If
        If dayButtonPressedBottomMiddleBackgroundColor Is Nothing Then
            dayButtonPressedBottomMiddleBackgroundColor = New PTXmlColor(255, 130, 194, 228)
        End If
        If dayButtonPressedBottomBackgroundColor Is Nothing Then
            dayButtonPressedBottomBackgroundColor = New PTXmlColor(255, 106, 182, 222)
        End If
        If dayButtonHighlightedOuterBorderColor Is Nothing Then
            ' The highlighted outer border is the only day button colour whose first component is
            ' 178 rather than 255.
            dayButtonHighlightedOuterBorderColor = New PTXmlColor(178, 153, 222, 253)
        End If
        If dayButtonHighlightedInnerBorderColor Is Nothing Then
            dayButtonHighlightedInnerBorderColor = New PTXmlColor(255, 231, 245, 253)
        End If
        If dayButtonHighlightedTopBackgroundColor Is Nothing Then
            dayButtonHighlightedTopBackgroundColor = New PTXmlColor(255, 241, 248, 253)
        End If
        If dayButtonHighlightedBottomBackgroundColor Is Nothing Then
            dayButtonHighlightedBottomBackgroundColor = New PTXmlColor(255, 213, 239, 252)
        End If
        If dayButtonSelectedOuterBorderColor Is Nothing Then
            dayButtonSelectedOuterBorderColor = New PTXmlColor(255, 166, 217, 244)
        End If
        If dayButtonSelectedInnerBorderColor Is Nothing Then
            dayButtonSelectedInnerBorderColor = New PTXmlColor(255, 215, 240, 252)
        End If
        If dayButtonSelectedTopBackgroundColor Is Nothing Then
            dayButtonSelectedTopBackgroundColor = New PTXmlColor(255, 227, 244, 252)
        End If
        If dayButtonSelectedBottomBackgroundColor Is Nothing Then
            dayButtonSelectedBottomBackgroundColor = New PTXmlColor(255, 166, 217, 244)
        End If
        ' todayBorderColor takes the same components as dayButtonPressedOuterBorderColor (255, 44,
        ' 98, 139). They are separate objects, so changing one leaves the other as it is.
        If todayBorderColor Is Nothing Then
            todayBorderColor = New PTXmlColor(255, 44, 98, 139)
        End If
        ' A new font gets only its family and fore colour here. Its other settings keep whatever
        ' PTXmlFont gives a new instance. A font that was loaded is kept whole, but one without a
        ' fore colour gets this default, since Reset calls SetFrom on it.
        If bodyFont Is Nothing Then
            bodyFont = New PTXmlFont
            bodyFont.fontFamily = "Microsoft Sans Serif"
        End If
        If bodyFont.foreColor Is Nothing Then bodyFont.foreColor = New PTXmlColor(Color.Black)
        If headerFont Is Nothing Then
            headerFont = New PTXmlFont
            headerFont.fontFamily = "Microsoft Sans Serif"
        End If
        If headerFont.foreColor Is Nothing Then headerFont.foreColor = New PTXmlColor(Color.White)
        If weekNameFont Is Nothing Then
            weekNameFont = New PTXmlFont
            weekNameFont.fontFamily = "Microsoft Sans Serif"
        End If
        If weekNameFont.foreColor Is Nothing Then weekNameFont.foreColor = New PTXmlColor(Color.Black)
    End Sub

    ''' <summary>
    ''' Restores every default, including values the user changed. Initialize, by contrast, fills
    ''' only the gaps.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        ' Initialize runs first so every field and font is non-Nothing before the SetFrom calls
        ' below. Without it, a style that was never initialized would throw NullReferenceException
        ' on the first SetFrom.
        Me.Initialize()
        headerDateFormat = "MMMM' - 'yyyy"
        ' SetFrom writes the default into the existing PTXmlColor instead of assigning a new one.
        ' Code that kept a reference to one of these objects therefore still holds the object this
        ' style uses.
        bodyBorderColor.SetFrom(255, 156, 182, 197)
        bodyBackgroundColor.SetFrom(Color.White)
        headerOuterBorderColor.SetFrom(255, 19, 28, 36)
        headerTopInnerBorderColor.SetFrom(255, 178, 204, 216)
        headerTopMiddleInnerBorderColor.SetFrom(255, 135, 178, 195)
        headerBottomMiddleInnerBorderColor.SetFrom(255, 117, 164, 183)
        headerBottomInnerBorderColor.SetFrom(255, 150, 195, 206)
        headerTopBackgroundColor.SetFrom(255, 131, 171, 192)
        headerTopMiddleBackgroundColor.SetFrom(255, 63, 126, 157)
        headerBottomMiddleBackgroundColor.SetFrom(255, 10, 82, 118)
        headerBottomBackgroundColor.SetFrom(255, 77, 149, 169)
        headerBackgroundTextColor.SetFrom(Color.Black)
        navigationButtonBorderColor.SetFrom(Color.Transparent)
        navigationButtonHoverTopOuterBorderColor.SetFrom(255, 81, 111, 127)
        navigationButtonHoverTopMiddleOuterBorderColor.SetFrom(255, 45, 87, 109)
        navigationButtonHoverBottomMiddleOuterBorderColor.SetFrom(255, 14, 60, 85)
        navigationButtonHoverBottomOuterBorderColor.SetFrom(255, 42, 84, 104)
        navigationButtonHoverTopInnerBorderColor.SetFrom(255, 81, 111, 127)
        navigationButtonHoverTopMiddleInnerBorderColor.SetFrom(255, 121, 165, 187)
        navigationButtonHoverBottomMiddleInnerBorderColor.SetFrom(255, 84, 134, 159)
        navigationButtonHoverBottomInnerBorderColor.SetFrom(255, 109, 154, 175)
        navigationButtonHoverTopBackgroundColor.SetFrom(255, 66, 196, 210)
        navigationButtonHoverTopMiddleBackgroundColor.SetFrom(255, 72, 132, 162)
        navigationButtonHoverBottomMiddleBackgroundColor.SetFrom(0, 72, 132, 162)
        navigationButtonHoverBottomBackgroundColor.SetFrom(0, 72, 132, 162)
        navigationButtonPressedTopOuterBorderColor.SetFrom(255, 40, 56, 66)
        navigationButtonPressedTopMiddleOuterBorderColor.SetFrom(255, 26, 45, 58)
        navigationButtonPressedBottomMiddleOuterBorderColor.SetFrom(255, 16, 36, 50)
        navigationButtonPressedBottomOuterBorderColor.SetFrom(255, 27, 47, 59)
        navigationButtonPressedInnerBorderColor.SetFrom(Color.Transparent)
        navigationButtonPressedTopBackgroundColor.SetFrom(255, 85, 110, 124)
        navigationButtonPressedTopMiddleBackgroundColor.SetFrom(255, 88, 127, 150)
        navigationButtonPressedMiddleBackgroundColor.SetFrom(255, 56, 114, 148)
        navigationButtonPressedBottomMiddleBackgroundColor.SetFrom(255, 5, 69, 108)
        navigationButtonPressedBottomBackgroundColor.SetFrom(255, 43, 101, 134)
        navigationButtonForegroundIconColor.SetFrom(Color.White)
        navigationButtonBackgroundIconColor.SetFrom(Color.Transparent)
        navigationButtonHoverForegroundIconColor.SetFrom(Color.White)
        navigationButtonHoverBackgroundIconColor.SetFrom(Color.Transparent)
        navigationButtonPressedForegroundIconColor.SetFrom(Color.White)
        navigationButtonPressedBackgroundIconColor.SetFrom(Color.Transparent)
        daysOfWeekBackgroundColor.SetFrom(Color.White)
        daysOfWeekOuterBorderColor.SetFrom(Color.White)
        daysOfWeekInnerBorderColor.SetFrom(255, 224, 224, 224)
        dayButtonPressedOuterBorderColor.SetFrom(255, 44, 98, 139)
        dayButtonPressedInnerBorderColor.SetFrom(255, 158, 176, 186)
        dayButtonPressedTopBackgroundColor.SetFrom(255, 169, 222, 251)
        dayButtonPressedTopMiddleBackgroundColor.SetFrom(255, 152, 208, 237)
        dayButtonPressedBottomMiddleBackgroundColor.SetFrom(255, 130, 194, 228)
        dayButtonPressedBottomBackgroundColor.SetFrom(255, 106, 182, 222)
        dayButtonHighlightedOuterBorderColor.SetFrom(178, 153, 222, 253)
        dayButtonHighlightedInnerBorderColor.SetFrom(255, 231, 245, 253)
        dayButtonHighlightedTopBackgroundColor.SetFrom(255, 241, 248, 253)
        dayButtonHighlightedBottomBackgroundColor.SetFrom(255, 213, 239, 252)
        dayButtonSelectedOuterBorderColor.SetFrom(255, 166, 217, 244)
        dayButtonSelectedInnerBorderColor.SetFrom(255, 215, 240, 252)
        dayButtonSelectedTopBackgroundColor.SetFrom(255, 227, 244, 252)
        dayButtonSelectedBottomBackgroundColor.SetFrom(255, 166, 217, 244)
        todayBorderColor.SetFrom(255, 44, 98, 139)
        ' For fonts, only the family and fore colour are restored. Any other settings a loaded
        ' PTXmlFont carries are left as they were.
        bodyFont.fontFamily = "Microsoft Sans Serif"
        bodyFont.foreColor.SetFrom(Color.Black)
        headerFont.fontFamily = "Microsoft Sans Serif"
        headerFont.foreColor.SetFrom(Color.White)
        weekNameFont.fontFamily = "Microsoft Sans Serif"
        weekNameFont.foreColor.SetFrom(Color.Black)
    End Sub


End Class

''' <summary>
''' Top-level style container with one field per styled area of the workspace, each of its own style
''' class. The whole object is what the PTPresentationAdapters setters receive.
''' </summary>
Public Class PTWorkspaceStyles
    Implements IPTStyle

    ''' <summary>
    ''' Each field is Nothing until Initialize runs or XmlSerializer fills it from XML, so code
    ''' reading these fields before Initialize must expect Nothing.
    ''' </summary>
    Public window As PTWindowStyle
    Public grid As PTGridStyle
    Public cashCntrl As PTCashCntrlStyle
    Public quoteView As PTPricesViewStyle
    Public priceChange As PTPriceChangeStyle
    Public marginLevel As PTMarginLevelStyle
    Public orderForm As PTWindowOrderStyle
    Public tabStyle As PTTabStyle
    Public newTransaction As PTNewTransactionStyle
    Public priceAlerts As PTPriceAlertStyle
    Public chartCntrl As PTChatCntrlStyle
    Public chart As PTChartCntrlStyle
    Public optionMap As PTOptionMapStyle
    Public radTabStrip As PTRadTabStripStyle
    Public radItem As PTRadItemStyle
    Public dockWindow As PTDockWindowTitleBarStyle
    Public calendar As PTCalendarStyle

    ''' <summary>
    ''' Backing field for changed. Nothing in this class reads or writes it apart from the property,
    ''' so its value comes only from callers.
    ''' </summary>
    Private mChanged As Boolean
    ''' <summary>
    ''' XmlIgnore keeps the flag out of serialized output, so a freshly loaded instance always
    ''' starts with changed set to False.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property changed() As Boolean
        Get
            Return mChanged
        End Get
        Set(ByVal value As Boolean)
            mChanged = value
        End Set
    End Property


    ''' <summary>
    ''' Builds the object graph in two passes: first every missing sub-style is created, then each
    ''' sub-style's own Initialize fills its missing values. A sub-style read from XML is kept and
    ''' only completed, while a missing one is created and then given its defaults by its own
    ''' Initialize.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        If window Is Nothing Then
            window = New PTWindowStyle
        End If
        If grid Is Nothing Then
            grid = New PTGridStyle
        End If

        If cashCntrl Is Nothing Then
            cashCntrl = New PTCashCntrlStyle
        End If

        If quoteView Is Nothing Then
            quoteView = New PTPricesViewStyle
        End If

        If priceChange Is Nothing Then
            priceChange = New PTPriceChangeStyle
        End If

        If marginLevel Is Nothing Then
            marginLevel = New PTMarginLevelStyle
        End If

        If orderForm Is Nothing Then
            orderForm = New PTWindowOrderStyle()
        End If

        If tabStyle Is Nothing Then
            tabStyle = New PTTabStyle()
        End If

        If newTransaction Is Nothing Then
            newTransaction = New PTNewTransactionStyle()
        End If

        If priceAlerts Is Nothing Then
            priceAlerts = New PTPriceAlertStyle()
        End If

        If chartCntrl Is Nothing Then
            chartCntrl = New PTChatCntrlStyle()
        End If

        If chart Is Nothing Then
            chart = New PTChartCntrlStyle
        End If

        If optionMap Is Nothing Then
            optionMap = New PTOptionMapStyle
        End If

        If radTabStrip Is Nothing Then
            radTabStrip = New PTRadTabStripStyle
        End If
        If radItem Is Nothing Then
            radItem = New PTRadItemStyle
        End If
        If dockWindow Is Nothing Then
            dockWindow = New PTDockWindowTitleBarStyle
        End If
        ' calendar is the one sub-style whose class appears in this file, so its Initialize below
        ' is the PTCalendarStyle code above.
        If calendar Is Nothing Then
            calendar = New PTCalendarStyle
        End If

        ' All seventeen sub-styles exist at this point, since each was checked above. Each
        ' Initialize fills only that sub-style's own gaps.
        window.Initialize()
        grid.Initialize()
        cashCntrl.Initialize()
        quoteView.Initialize()
        priceChange.Initialize()
        marginLevel.Initialize()
        orderForm.Initialize()
        tabStyle.Initialize()
        newTransaction.Initialize()
        priceAlerts.Initialize()
        chartCntrl.Initialize()
        chart.Initialize()
        optionMap.Initialize()
        radTabStrip.Initialize()
        radItem.Initialize()
        dockWindow.Initialize()
        ' This leaves every calendar colour, font and font fore colour non-Nothing before
        ' SetCalendarStyle is handed this object.
        calendar.Initialize()

        ' The adapter setters run last and take the whole container, so each receives an object
        ' whose sub-styles are all created and initialized. Moving these calls above the
        ' Initialize pass would hand them members that may still be Nothing.
        ProTrader.Utilities.PTPresentationAdapters.SetQuoteBottonStyle(Me)
        ProTrader.Utilities.PTPresentationAdapters.SetOptionQuoteStyle(Me)
        ProTrader.Utilities.PTPresentationAdapters.SetQuoteViewStyle(Me)
        ProTrader.Utilities.PTPresentationAdapters.SetOrderFormStyle(Me)
        ProTrader.Utilities.PTPresentationAdapters.SetOptionMapStyle(Me)
        ProTrader.Utilities.PTPresentationAdapters.SetCalendarStyle(Me)
    End Sub

    ''' <summary>
    ''' Returns every sub-style to its defaults. Initialize runs first so each field exists before
    ''' its Reset is called. Because Initialize already ends with the six adapter calls, those
    ''' setters run twice: once with the values as they were, and again below with the defaults.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        Initialize()
        ' Each sub-style's Reset handles its own defaults. PTCalendarStyle.Reset, shown above,
        ' calls its own Initialize before overwriting.
        window.Reset()
        grid.Reset()
        cashCntrl.Reset()
        quoteView.Reset()
        priceChange.Reset()
        marginLevel.Reset()
        orderForm.Reset()
        tabStyle.Reset()
        newTransaction.Reset()
        priceAlerts.Reset()
        chartCntrl.Reset()
        chart.Reset()
        optionMap.Reset()
        radTabStrip.Reset()
        radItem.Reset()
        dockWindow.Reset()
        calendar.Reset()

        ' This second round of adapter calls is the one that receives the restored defaults, so it
        ' must stay after the last sub-style Reset.
        ProTrader.Utilities.PTPresentationAdapters.SetQuoteBottonStyle(Me)
        ProTrader.Utilities.PTPresentationAdapters.SetOptionQuoteStyle(Me)
        ProTrader.Utilities.PTPresentationAdapters.SetQuoteViewStyle(Me)
        ProTrader.Utilities.PTPresentationAdapters.SetOrderFormStyle(Me)
        ProTrader.Utilities.PTPresentationAdapters.SetOptionMapStyle(Me)
        ProTrader.Utilities.PTPresentationAdapters.SetCalendarStyle(Me)
    End Sub

End Class

End Namespace
