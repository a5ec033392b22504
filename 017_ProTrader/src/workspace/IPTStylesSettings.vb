' Holds three sets of public, mutable font and colour settings, each following the same IPTStyle
' pattern of Initialize and Reset. Initialize only fills in: it creates an object for each field
' that is still Nothing, so values assigned before the call survive. Reset first calls Initialize
' so every field exists, then overwrites each object in place through SetFrom instead of replacing
' it, so any other holder of the same object sees the new values. Each default therefore appears
' twice per class, once in Initialize and once in Reset, and the two lists must be changed
' together.
Namespace workspace
''' <summary>
''' Fonts and colours for quote, bid/ask, high/low, option and repeat-button drawing. Every field
''' starts as Nothing and gets a value from Initialize or from an earlier assignment. Some fonts end
''' up sharing their foreground colour object with a separate foreColor field.
''' </summary>
Public Class PTCashCntrlStyle
    Implements IPTStyle

    ''' <summary>
    ''' The first seven fonts get family and size from a System.Drawing.Font in Initialize. The rest
    ''' get only a family name and a foreColor.
    ''' </summary>
    Public fontTitle As PTXmlFont
    Public fontLabelBidAsk As PTXmlFont
    Public fontValueBidAsk As PTXmlFont
    Public fontPipts As PTXmlFont
    Public fontLabelHighLow As PTXmlFont
    Public fontValueHighLow As PTXmlFont
    Public fontSuperscript As PTXmlFont
    Public optionBelowTheMoneyFont As PTXmlFont
    Public optionAboveTheMoneyFont As PTXmlFont
    Public strikeFont As PTXmlFont
    Public mainHeaderFont As PTXmlFont
    Public bidAskHeaderFont As PTXmlFont
    Public quoteTitleFont As PTXmlFont
    Public quoteButtonHeaderFont As PTXmlFont
    Public quoteButtonFont As PTXmlFont
    Public quoteSpreadFont As PTXmlFont

    ''' <summary>
    ''' Background colours. Several come in Top/Bottom pairs, one pair for each button state.
    ''' </summary>
    Public backColorTitle As PTXmlColor
    Public backColorLabelBidAsk As PTXmlColor
    Public backColorQuoteButtonTop As PTXmlColor
    Public backColorQuoteButtonBottom As PTXmlColor
    Public backColorQuoteButtonShowTicketTop As PTXmlColor
    Public backColorQuoteButtonShowTicketBottom As PTXmlColor
    Public backColorQuoteButtonDblClickTop As PTXmlColor
    Public backColorQuoteButtonDblClickBottom As PTXmlColor
    Public backColorQuoteButtonClickTop As PTXmlColor
    Public backColorQuoteButtonClickBottom As PTXmlColor
    Public backColorPips2 As PTXmlColor
    Public backColorLabelHighLow As PTXmlColor
    Public backColorValueHighColor As PTXmlColor

    ''' <summary>
    ''' After Initialize, the first six of these are the same objects that fontTitle,
    ''' fontLabelBidAsk, fontValueBidAsk, fontPipts, fontLabelHighLow and fontValueHighLow hold as
    ''' foreColor.
    ''' </summary>
    Public foreColorTitle As PTXmlColor
    Public foreColorLabelBidAsk As PTXmlColor
    Public foreColorValueBidAsk As PTXmlColor
    Public foreColorPipts As PTXmlColor
    Public foreColorLabelHighLow As PTXmlColor
    Public foreColorValueHighLow As PTXmlColor
    Public highlightColor As PTXmlColor
    Public gridBorderColor As PTXmlColor
    Public optionAboveTheMoneyBackground As PTXmlColor
    Public optionBelowTheMoneyBackground As PTXmlColor
    Public optionInvalidBidAskForeground As PTXmlColor 'FB-1087
    Public optionBackgroundColor As PTXmlColor

    ''' <summary>
    ''' Pressed and hover colours for the repeat button, given as top and bottom pairs.
    ''' </summary>
    Public repeatButtonPressedTopGradientColor As PTXmlColor
    Public repeatButtonPressedBottomGradientColor As PTXmlColor
    Public repeatButtonHoverTopGradientColor As PTXmlColor
    Public repeatButtonHoverBottomGradientColor As PTXmlColor

    'FB-1083
    Public repeatButtonPressedBorderColor As PTXmlColor
    Public repeatButtonHoverBorderColor As PTXmlColor
    Public bidAskHyperlinkHoverColor As PTXmlColor

    ''' <summary>
    ''' Colours for quote items, headers, borders and spreads. The Rfs pair at the end gets its
    ''' defaults near the end of Initialize.
    ''' </summary>
    Public cashQuoteItemBackground As PTXmlColor
    Public quoteHeaderBackground As PTXmlColor
    Public quoteBorderColor As PTXmlColor
    Public quoteSelectedBorderColor As PTXmlColor
    Public quoteSpreadBorderColor As PTXmlColor
    Public quoteSpreadBackground As PTXmlColor
    Public backColorQuoteButtonRfsTop As PTXmlColor
    Public backColorQuoteButtonRfsBottom As PTXmlColor

    'FB-1425
    Public foreColorReceiveMainText As PTXmlColor
    Public foreColorPayMainText As PTXmlColor

    ''' <summary>
    ''' Checks fields one at a time and only creates missing ones, so a partly filled style keeps
    ''' every value it already has. For example, if only backColorTitle was set earlier, it stays as
    ''' it is and every other field gets its default. The last block always runs and relinks the
    ''' font colours, even for fonts that already existed.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        'Fonts
        If fontTitle Is Nothing Then
            fontTitle = New PTXmlFont
            ' Takes family and size from a Font built here, in points: 9.75 for the title, 8.25
            ' for labels and values, 20.25 for pips, 14.25 for superscript.
            fontTitle.SetFrom(New Font("Arial", 9.75))
        End If
        If fontLabelBidAsk Is Nothing Then
            fontLabelBidAsk = New PTXmlFont
            fontLabelBidAsk.SetFrom(New Font("Arial", 8.25))
        End If
        If fontValueBidAsk Is Nothing Then
            fontValueBidAsk = New PTXmlFont
            fontValueBidAsk.SetFrom(New Font("Arial", 8.25))
        End If
        If fontPipts Is Nothing Then
            fontPipts = New PTXmlFont
            fontPipts.SetFrom(New Font("Arial", 20.25))
        End If
        If fontLabelHighLow Is Nothing Then
            fontLabelHighLow = New PTXmlFont
            fontLabelHighLow.SetFrom(New Font("Arial", 8.25))
        End If
        If fontValueHighLow Is Nothing Then
            fontValueHighLow = New PTXmlFont
            fontValueHighLow.SetFrom(New Font("Arial", 8.25))
        End If
        If fontSuperscript Is Nothing Then
            fontSuperscript = New PTXmlFont
            fontSuperscript.SetFrom(New Font("Arial", 14.25))
        End If

        'Backgrounds
        If backColorTitle Is Nothing Then backColorTitle = New PTXmlColor(Color.White)
        ' The four-argument colours pass plain numbers to the PTXmlColor constructor. Reset
        ' repeats the same numbers through SetFrom, so change both places together.
        If backColorLabelBidAsk Is Nothing Then backColorLabelBidAsk = New PTXmlColor(255, 238, 232, 219)
        If backColorQuoteButtonTop Is Nothing Then backColorQuoteButtonTop = New PTXmlColor(255, 225, 252, 224)
        If backColorQuoteButtonBottom Is Nothing Then backColorQuoteButtonBottom = New PTXmlColor(255, 238, 238, 238)
        If backColorQuoteButtonShowTicketTop Is Nothing Then backColorQuoteButtonShowTicketTop = New PTXmlColor(Color.White)
        If backColorQuoteButtonShowTicketBottom Is Nothing Then backColorQuoteButtonShowTicketBottom = New PTXmlColor(255, 187, 255, 187)
        If backColorQuoteButtonDblClickTop Is Nothing Then backColorQuoteButtonDblClickTop = New PTXmlColor(Color.White)
        If backColorQuoteButtonDblClickBottom Is Nothing Then backColorQuoteButtonDblClickBottom = New PTXmlColor(255, 255, 221, 136)
        If backColorQuoteButtonClickTop Is Nothing Then backColorQuoteButtonClickTop = New PTXmlColor(Color.White)
        If backColorQuoteButtonClickBottom Is Nothing Then backColorQuoteButtonClickBottom = New PTXmlColor(255, 255, 85, 85)
        If backColorPips2 Is Nothing Then backColorPips2 = New PTXmlColor(255, 170, 170, 170)
        If backColorLabelHighLow Is Nothing Then backColorLabelHighLow = New PTXmlColor(255, 221, 221, 221)
        If backColorValueHighColor Is Nothing Then backColorValueHighColor = New PTXmlColor(255, 227, 250, 226)
        If highlightColor Is Nothing Then highlightColor = New PTXmlColor(255, 100, 255, 139)
        If gridBorderColor Is Nothing Then gridBorderColor = New PTXmlColor(Color.Gray)
        If optionAboveTheMoneyBackground Is Nothing Then optionAboveTheMoneyBackground = New PTXmlColor(Color.White)
        If optionBelowTheMoneyBackground Is Nothing Then optionBelowTheMoneyBackground = New PTXmlColor(255, 250, 241, 167)
        If optionInvalidBidAskForeground Is Nothing Then optionInvalidBidAskForeground = New PTXmlColor(255, 150, 150, 150)  'FB-1087
        If optionBackgroundColor Is Nothing Then optionBackgroundColor = New PTXmlColor(255, 229, 229, 229)

        'Repeat button color
        If repeatButtonPressedTopGradientColor Is Nothing Then repeatButtonPressedTopGradientColor = New PTXmlColor(Color.DarkOrange)
        If repeatButtonPressedBottomGradientColor Is Nothing Then repeatButtonPressedBottomGradientColor = New PTXmlColor(Color.Orange)
        If repeatButtonHoverTopGradientColor Is Nothing Then repeatButtonHoverTopGradientColor = New PTXmlColor(Color.White)
        If repeatButtonHoverBottomGradientColor Is Nothing Then repeatButtonHoverBottomGradientColor = New PTXmlColor(Color.Orange)


        'FB-1083
        If repeatButtonPressedBorderColor Is Nothing Then repeatButtonPressedBorderColor = New PTXmlColor(Color.Black)
        If repeatButtonHoverBorderColor Is Nothing Then repeatButtonHoverBorderColor = New PTXmlColor(Color.Black)
        ' For these header and option fonts, the family is set only when the font is created here,
        ' but the foreColor check is separate. A font that already exists without a foreColor
        ' still gets black, which Reset relies on when it calls foreColor.SetFrom.
        If mainHeaderFont Is Nothing Then
            mainHeaderFont = New PTXmlFont
            mainHeaderFont.fontFamily = "Microsoft Sans Serif"
        End If
        ' Without this guard, Reset would throw on mainHeaderFont.foreColor.SetFrom whenever an
        ' existing mainHeaderFont had no colour.
        If mainHeaderFont.foreColor Is Nothing Then mainHeaderFont.foreColor = New PTXmlColor(Color.Black)
        If bidAskHeaderFont Is Nothing Then
            bidAskHeaderFont = New PTXmlFont
            bidAskHeaderFont.fontFamily = "Microsoft Sans Serif"
        End If
        If bidAskHeaderFont.foreColor Is Nothing Then bidAskHeaderFont.foreColor = New PTXmlColor(Color.Black)
        If bidAskHyperlinkHoverColor Is Nothing Then bidAskHyperlinkHoverColor = New PTXmlColor(Color.DarkRed)
        If cashQuoteItemBackground Is Nothing Then cashQuoteItemBackground = New PTXmlColor(255, 244, 244, 244)
        If quoteHeaderBackground Is Nothing Then quoteHeaderBackground = New PTXmlColor(255, 221, 221, 221)
        If quoteBorderColor Is Nothing Then quoteBorderColor = New PTXmlColor(Color.Gray)
        If quoteSelectedBorderColor Is Nothing Then quoteSelectedBorderColor = New PTXmlColor(Color.DarkOrange)
        If quoteSpreadBorderColor Is Nothing Then quoteSpreadBorderColor = New PTXmlColor(Color.White)
        If quoteSpreadBackground Is Nothing Then quoteSpreadBackground = New PTXmlColor(Color.Black)

        ' These option-money, strike and quote fonts follow the same pattern: family on creation
        ' only, then a separate foreColor guard. quoteSpreadFont defaults to white text, unlike
        ' the rest.
        If optionBelowTheMoneyFont Is Nothing Then
            optionBelowTheMoneyFont = New PTXmlFont
            optionBelowTheMoneyFont.fontFamily = "Microsoft Sans Serif"
        End If
        If optionBelowTheMoneyFont.foreColor Is Nothing Then optionBelowTheMoneyFont.foreColor = New PTXmlColor(Color.Black)
        If optionAboveTheMoneyFont Is Nothing Then
            optionAboveTheMoneyFont = New PTXmlFont
            optionAboveTheMoneyFont.fontFamily = "Microsoft Sans Serif"
        End If
        If optionAboveTheMoneyFont.foreColor Is Nothing Then optionAboveTheMoneyFont.foreColor = New PTXmlColor(Color.Black)
        If strikeFont Is Nothing Then
            strikeFont = New PTXmlFont
            strikeFont.fontFamily = "Tahoma"
        End If
        If strikeFont.foreColor Is Nothing Then strikeFont.foreColor = New PTXmlColor(Color.Black)
        If quoteTitleFont Is Nothing Then
            quoteTitleFont = New PTXmlFont
            quoteTitleFont.fontFamily = "Microsoft Sans Serif"
        End If
        If quoteTitleFont.foreColor Is Nothing Then quoteTitleFont.foreColor = New PTXmlColor(Color.Black)
        If quoteButtonHeaderFont Is Nothing Then
            quoteButtonHeaderFont = New PTXmlFont
            quoteButtonHeaderFont.fontFamily = "Microsoft Sans Serif"
        End If
        If quoteButtonHeaderFont.foreColor Is Nothing Then quoteButtonHeaderFont.foreColor = New PTXmlColor(Color.Black)
        If quoteButtonFont Is Nothing Then
            quoteButtonFont = New PTXmlFont
            quoteButtonFont.fontFamily = "Tahoma"
        End If
        If quoteButtonFont.foreColor Is Nothing Then quoteButtonFont.foreColor = New PTXmlColor(Color.Black)
        If quoteSpreadFont Is Nothing Then
            quoteSpreadFont = New PTXmlFont
            quoteSpreadFont.fontFamily = "Microsoft Sans Serif"
        End If
        If quoteSpreadFont.foreColor Is Nothing Then quoteSpreadFont.foreColor = New PTXmlColor(Color.White)

        ' Defaults for the Rfs button pair: orange on top, WhiteSmoke at the bottom.
        If backColorQuoteButtonRfsTop Is Nothing Then backColorQuoteButtonRfsTop = New PTXmlColor(Color.Orange)
        If backColorQuoteButtonRfsBottom Is Nothing Then backColorQuoteButtonRfsBottom = New PTXmlColor(Color.WhiteSmoke)

        'FB-1425
        If foreColorReceiveMainText Is Nothing Then foreColorReceiveMainText = New PTXmlColor(Color.DarkGreen)
        If foreColorPayMainText Is Nothing Then foreColorPayMainText = New PTXmlColor(Color.DarkRed)

        ' These six colours must exist before the block below, because it copies them into the
        ' fonts' foreColor. If any were still Nothing, that font would lose its colour.
        If foreColorTitle Is Nothing Then foreColorTitle = New PTXmlColor(Color.Black)
        If foreColorLabelBidAsk Is Nothing Then foreColorLabelBidAsk = New PTXmlColor(Color.Black)
        If foreColorValueBidAsk Is Nothing Then foreColorValueBidAsk = New PTXmlColor(Color.Black)
        If foreColorPipts Is Nothing Then foreColorPipts = New PTXmlColor(Color.Black)
        If foreColorLabelHighLow Is Nothing Then foreColorLabelHighLow = New PTXmlColor(Color.Black)
        If foreColorValueHighLow Is Nothing Then foreColorValueHighLow = New PTXmlColor(Color.Black)

        'update font forecolors
        fontTitle.foreColor = foreColorTitle
        ' Like the title assignment just above, each line makes the font's foreColor the very same
        ' PTXmlColor object as the matching field, not a copy. A later SetFrom on
        ' foreColorLabelBidAsk therefore also changes the colour fontLabelBidAsk reports.
        fontLabelBidAsk.foreColor = foreColorLabelBidAsk
        fontValueBidAsk.foreColor = foreColorValueBidAsk
        fontPipts.foreColor = foreColorPipts
        ' fontSuperscript shares foreColorPipts with fontPipts, so both fonts always show the same
        ' foreground colour after Initialize.
        fontSuperscript.foreColor = foreColorPipts
        fontLabelHighLow.foreColor = foreColorLabelHighLow
        fontValueHighLow.foreColor = foreColorValueHighLow

    End Sub

    ''' <summary>
    ''' Restores every default while keeping the existing objects, so anything that already holds a
    ''' reference to one of them picks up the reset values.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        ' Must come first: it guarantees no field is Nothing and links the fonts to the foreColor
        ' fields. Without it, every SetFrom below would throw on a style that was never
        ' initialized.
        Initialize()

        'Reset
        'Fonts
        fontTitle.SetFrom(New Font("Arial", 9.75))
        ' These Font sizes must match those in Initialize. Only family and size are given here,
        ' and the foreColor reset happens at the end through the shared colour fields.
        fontLabelBidAsk.SetFrom(New Font("Arial", 8.25))
        fontValueBidAsk.SetFrom(New Font("Arial", 8.25))
        fontPipts.SetFrom(New Font("Arial", 20.25))
        fontSuperscript.SetFrom(New Font("Arial", 14.25))
        fontLabelHighLow.SetFrom(New Font("Arial", 8.25))
        fontValueHighLow.SetFrom(New Font("Arial", 8.25))

        'Backgrounds
        backColorTitle.SetFrom(Color.White)
        backColorLabelBidAsk.SetFrom(255, 238, 232, 219)
        backColorQuoteButtonTop.SetFrom(255, 225, 252, 224)
        backColorQuoteButtonBottom.SetFrom(255, 238, 238, 238)
        backColorQuoteButtonShowTicketTop.SetFrom(Color.White)
        backColorQuoteButtonShowTicketBottom.SetFrom(255, 187, 255, 187)
        backColorQuoteButtonDblClickTop.SetFrom(Color.White)
        backColorQuoteButtonDblClickBottom.SetFrom(255, 255, 221, 136)
        backColorQuoteButtonClickTop.SetFrom(Color.White)
        backColorQuoteButtonClickBottom.SetFrom(255, 255, 85, 85)
        backColorPips2.SetFrom(255, 170, 170, 170)
        backColorLabelHighLow.SetFrom(255, 221, 221, 221)
        backColorValueHighColor.SetFrom(255, 227, 250, 226)
        highlightColor.SetFrom(255, 100, 255, 139)
        gridBorderColor.SetFrom(Color.Gray)
        optionAboveTheMoneyBackground.SetFrom(Color.White)
        optionBelowTheMoneyBackground.SetFrom(255, 250, 241, 167)
        optionBackgroundColor.SetFrom(255, 229, 229, 229)

        'Repeat button color
        repeatButtonPressedTopGradientColor.SetFrom(Color.DarkOrange)
        repeatButtonPressedBottomGradientColor.SetFrom(Color.Orange)
        repeatButtonHoverTopGradientColor.SetFrom(Color.White)
        repeatButtonHoverBottomGradientColor.SetFrom(Color.Orange)

        'FB-1083
        repeatButtonPressedBorderColor.SetFrom(Color.Black)
        repeatButtonHoverBorderColor.SetFrom(Color.Black)
        ' For these fonts only the family and foreColor are reset. A size, if set, is not touched
        ' here.
        mainHeaderFont.fontFamily = "Microsoft Sans Serif"
        mainHeaderFont.foreColor.SetFrom(Color.Black)
        bidAskHeaderFont.fontFamily = "Microsoft Sans Serif"
        bidAskHeaderFont.foreColor.SetFrom(Color.Black)
        bidAskHyperlinkHoverColor.SetFrom(Color.DarkRed)
        cashQuoteItemBackground.SetFrom(255, 244, 244, 244)
        quoteHeaderBackground.SetFrom(255, 221, 221, 221)
        quoteBorderColor.SetFrom(Color.Gray)
        quoteSelectedBorderColor.SetFrom(Color.DarkOrange)
        quoteSpreadBorderColor.SetFrom(Color.White)
        quoteSpreadBackground.SetFrom(Color.Black)

        optionBelowTheMoneyFont.fontFamily = "Microsoft Sans Serif"
        optionBelowTheMoneyFont.foreColor.SetFrom(Color.Black)
        optionAboveTheMoneyFont.fontFamily = "Microsoft Sans Serif"
        optionAboveTheMoneyFont.foreColor.SetFrom(Color.Black)
        strikeFont.fontFamily = "Tahoma"
        strikeFont.foreColor.SetFrom(Color.Black)
        quoteTitleFont.fontFamily = "Microsoft Sans Serif"
        quoteTitleFont.foreColor.SetFrom(Color.Black)
        quoteButtonHeaderFont.fontFamily = "Microsoft Sans Serif"
        quoteButtonHeaderFont.foreColor.SetFrom(Color.Black)
        quoteButtonFont.fontFamily = "Tahoma"
        quoteButtonFont.foreColor.SetFrom(Color.Black)
        quoteSpreadFont.fontFamily = "Microsoft Sans Serif"
        quoteSpreadFont.foreColor.SetFrom(Color.White)
        ' Reset here, away from the other option colours, but with the same value Initialize uses.
        optionInvalidBidAskForeground.SetFrom(255, 150, 150, 150)  'FB-1087

        backColorQuoteButtonRfsTop.SetFrom(Color.Orange)
        backColorQuoteButtonRfsBottom.SetFrom(Color.WhiteSmoke)


        'FB-1425
        foreColorReceiveMainText.SetFrom(Color.DarkGreen)
        foreColorPayMainText.SetFrom(Color.DarkRed)

        ' These SetFrom calls change the objects the fonts share as foreColor, so the seven linked
        ' fonts, superscript included, also go back to black.
        foreColorTitle.SetFrom(Color.Black)
        foreColorLabelBidAsk.SetFrom(Color.Black)
        foreColorValueBidAsk.SetFrom(Color.Black)
        foreColorPipts.SetFrom(Color.Black)
        foreColorLabelHighLow.SetFrom(Color.Black)
        foreColorValueHighLow.SetFrom(Color.Black)
    End Sub
End Class

''' <summary>
''' Colours and flash behaviour for showing price rises and falls.
''' </summary>
Public Class PTPriceChangeStyle
    Implements IPTStyle

    ''' <summary>
    ''' Created by Initialize as green for increases and red for decreases when missing.
    ''' </summary>
    Public foreColorPriceIncreased As PTXmlColor
    Public foreColorPriceDecreased As PTXmlColor
    ''' <summary>
    ''' Neither the declaration nor Initialize sets this, so it is 0 until Reset sets 250 or another
    ''' value is assigned.
    ''' </summary>
    Public colorSwapDuration As Integer
    ''' <summary>
    ''' Starts as Background from its initializer. Initialize leaves it alone, and Reset sets
    ''' Background again.
    ''' </summary>
    Public flashMode As FlashModes = FlashModes.Background

    ''' <summary>
    ''' With no explicit values, VB numbers these Off = 0, Background = 1 and Foreground = 2, so
    ''' inserting or reordering members changes the number each name maps to.
    ''' </summary>
    Public Enum FlashModes As Integer
        Off
        Background
        Foreground
    End Enum

    ''' <summary>
    ''' Only the two colour objects can be Nothing, so they are the only fields handled here.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        If foreColorPriceIncreased Is Nothing Then foreColorPriceIncreased = New PTXmlColor(Color.Green)
        If foreColorPriceDecreased Is Nothing Then foreColorPriceDecreased = New PTXmlColor(Color.Red)
    End Sub

    ''' <summary>
    ''' Besides the colours, restores colorSwapDuration and flashMode, which Initialize never sets.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        Initialize()
        foreColorPriceIncreased.SetFrom(Color.Green)
        foreColorPriceDecreased.SetFrom(Color.Red)
        ' The same number that a fresh instance lacks until Reset runs.
        colorSwapDuration = 250
        flashMode = FlashModes.Background

    End Sub
End Class

'FB-1422
Public Class PTMarginLevelStyle
    Implements IPTStyle

    ''' <summary>
    ''' Colours for the minimum and maintenance margin levels, defaulting to red and MediumPurple.
    ''' </summary>
    Public foreColorMinimum As PTXmlColor
    Public foreColorMaintenance As PTXmlColor

    'FB-1901
    Public showMarginUtilization As Boolean = True

    ''' <summary>
    ''' Leaves showMarginUtilization untouched. It is True from its initializer unless changed
    ''' later, and Reset sets it back to True.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        If foreColorMinimum Is Nothing Then foreColorMinimum = New PTXmlColor(Color.Red)
        If foreColorMaintenance Is Nothing Then foreColorMaintenance = New PTXmlColor(Color.MediumPurple)
    End Sub

    ''' <summary>
    ''' Calls Initialize first so both colour objects exist before SetFrom, then restores the
    ''' Boolean as well.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        Initialize()
        foreColorMinimum.SetFrom(Color.Red)
        foreColorMaintenance.SetFrom(Color.MediumPurple)

        'FB-1901
        showMarginUtilization = True

    End Sub
End Class
End Namespace
