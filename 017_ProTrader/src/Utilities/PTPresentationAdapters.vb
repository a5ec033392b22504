' Copies workspace style settings into the shared presentation style singletons, and connects
' quote views, instruments and lot sizing to the live price feed. Each Set*Style method reads one
' section of a PTWorkspaceStyles object and pushes it into one singleton: colors as separate A, R,
' G, B components, fonts as a family plus a foreground color. A later call therefore overwrites
' what every view of that kind shows. QuoteAdapter binds one quote view model to price events,
' culture changes, trading preferences and its host form's visibility, builds quotes under a lock,
' and turns user actions into order tickets or silent single-quote orders; OptionQuoteAdapter adds
' the option chain and days to expiry. Adapters subscribe in their constructor and are released
' with Unbind. InstrumentAdapter's shared constructor fills the cash instrument list, derives
' option instruments once symbols are loaded, and keeps unsupported options pending until a price
' update enables them.
Imports ProTrader.Forms
Imports ProTrader.Utilities
Imports ProTrader.Utilities.InstrumentAdapter
Namespace Utilities
    Module PTPresentationAdapters
        ''' <summary>
        ''' Shared flag between the module and InstrumentAdapter that gates option loading. The
        ''' shown code only ever sets it to True: once in InstrumentAdapter's shared constructor
        ''' when no price subscriptions are pending, or later when price initialization reports
        ''' progress 99. While it is False, the shared constructor does not call LoadOptions, and
        ''' the option lists stay empty until the progress handler runs.
        ''' </summary>
        Private bSymbolsLoaded As Boolean = False
        ''' <summary>
        ''' Module-wide notification that the display culture changed. Every live QuoteAdapter
        ''' subscribes in AddEventHandlers and answers by re-assigning its quote, so quote displays
        ''' re-read their values. Handlers receive Nothing for both sender and arguments, so they
        ''' must not read either.
        ''' </summary>
        Public Event CultureChaged As EventHandler
        ''' <summary>
        ''' Raises CultureChaged with no sender and no event data. Callers invoke it after switching
        ''' culture; subscribers run synchronously on the calling thread, one after another.
        ''' </summary>
        Public Sub OnCultureChanged()
            RaiseEvent CultureChaged(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Refreshes the product model from the application's current companySymbols collection, so
        ''' it reflects whatever symbol set the application holds at the moment of the call.
        ''' </summary>
        Public Sub UpdateProductList()
            Models.Products.UpdateProductsList(ProTrader.Main.ptApplication.companySymbols)
        End Sub

        ''' <summary>
        ''' Pushes the cash-control section of the workspace styles into the OptionQuoteStyle
        ''' singleton. Each block below takes one color from styles.cashCntrl and hands its alpha,
        ''' red, green and blue bytes to SetPropertyColor under a target property, so renaming a
        ''' workspace field or a target enum member means editing exactly one pairing. Because the
        ''' singleton is shared, calling this again replaces the values for every option quote view
        ''' at once. The styles argument is read only; it is never reassigned despite being passed
        ''' ByRef.
        ''' </summary>
        Public Sub SetOptionQuoteStyle(ByRef styles As workspace.PTWorkspaceStyles)
            ' The repeat button icon is resolved to a file path through the configuration's image
            ' lookup before any colors are set; the path is stored as a string, not loaded here.
            PTPresentation.ViewModels.OptionQuoteStyle.Instance.RepeatButtonIconFilePath = Main.config.imageFileName(Main.config.optionQuoteRepeatButtonIcon, True)

            ' Set Color.
            With styles.cashCntrl.gridBorderColor
                ' Inside each With block, .A, .R, .G and .B are the components of the workspace
                ' color, passed in alpha-first order to match SetPropertyColor's parameters.
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.GridBorderColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.optionAboveTheMoneyBackground
                ' The above-the-money and below-the-money backgrounds each feed only a top
                ' gradient color property; no bottom gradient counterpart is set for them in this
                ' method.
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.AboveTheMoneyTopGradientColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.optionBelowTheMoneyBackground
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.BelowTheMoneyTopGradientColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.optionInvalidBidAskForeground
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.ButtonInvalidForegroundColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.optionBackgroundColor
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.GridBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.repeatButtonPressedTopGradientColor
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.ButtonPressedTopGradientColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.repeatButtonPressedBottomGradientColor
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.ButtonPressedBottomGradientColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.repeatButtonHoverTopGradientColor
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.ButtonHoverTopGradientColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.repeatButtonHoverBottomGradientColor
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.ButtonHoverBottomGradientColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.repeatButtonPressedBorderColor
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.ButtonPressedBorderColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.repeatButtonHoverBorderColor
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.ButtonHoverBorderColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.bidAskHyperlinkHoverColor
                ' The hover foreground of the bid/ask buttons comes from the workspace hyperlink
                ' hover color, not from a repeat-button field as the neighbouring hover colors do.
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.ButtonHoverForegroundColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.cashQuoteItemBackground
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.GridCellBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.quoteHeaderBackground
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.GridHeaderRowTopGradientColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.quoteBorderColor
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.GridCellBorderColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.quoteSelectedBorderColor
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.SelectionBorderColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.quoteSpreadBorderColor
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.SpreadBorderColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.quoteSpreadBackground
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionQuoteViewColorProperties.SpreadBackgroundColor, .A, .R, .G, .B)
            End With

            ' Set Font
            With styles.cashCntrl.mainHeaderFont
                ' SetPropertyFont receives only the font family and the foreground ARGB
                ' components; the workspace font's size and style are not passed through this
                ' path. SetOrderFormStyle instead sets size, style and weight through separate
                ' properties.
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.OptionQuoteViewFontProperties.GridTitleStyle, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With

            With styles.cashCntrl.bidAskHeaderFont 'Bid/Ask header row FONT
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.OptionQuoteViewFontProperties.GridHeaderRowCellFontStyle, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With

            ' The below-the-money font drives the primary bid/ask cell style and the
            ' above-the-money font drives the second one, so the two row fonts can differ by
            ' moneyness.
            With styles.cashCntrl.optionBelowTheMoneyFont 'Bid/Ask Row FONT
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.OptionQuoteViewFontProperties.GridRowBidAskCellFontStyle, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With

            With styles.cashCntrl.optionAboveTheMoneyFont
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.OptionQuoteViewFontProperties.GridRowBidAskCellFontStyle2, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With


            With styles.cashCntrl.strikeFont
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.OptionQuoteViewFontProperties.GridRowStrikeCellFontStyle, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With

            With styles.cashCntrl.quoteTitleFont
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.OptionQuoteViewFontProperties.QuoteTitleFont, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With

            With styles.cashCntrl.quoteSpreadFont
                PTPresentation.ViewModels.OptionQuoteStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.OptionQuoteViewFontProperties.SpreadFont, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With
        End Sub

        ''' <summary>
        ''' Pushes the quoteView section of the workspace styles into the QuoteViewStyle singleton:
        ''' five colors for the quote pane, search pane, expander, item buttons and overlay glow,
        ''' then three fonts. Later calls overwrite the shared values for all quote views.
        ''' </summary>
        Public Sub SetQuoteViewStyle(ByRef styles As workspace.PTWorkspaceStyles)
            ' Set Color.
            With styles.quoteView.quoteViewBackgroundColor
                PTPresentation.ViewModels.QuoteViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteViewColorProperties.QuotePaneBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.quoteView.instrumentFinderBackgroundColor
                PTPresentation.ViewModels.QuoteViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteViewColorProperties.SearchPaneBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.quoteView.expanderBackgroundColor
                PTPresentation.ViewModels.QuoteViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteViewColorProperties.ButtonExpanderBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.quoteView.instrumentBackgroundColor
                PTPresentation.ViewModels.QuoteViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteViewColorProperties.ButtonBackgroundColor, .A, .R, .G, .B)
            End With


            With styles.quoteView.overlayGlowColor
                PTPresentation.ViewModels.QuoteViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteViewColorProperties.OverlayGlowColor, .A, .R, .G, .B)
            End With

            With styles.quoteView.instrumentLabelFont
                ' The workspace instrument label font is applied to the button item font property,
                ' and the instrument item font (next block) to the button title font property.
                ' Keep that pairing in mind when tracing a font setting from the workspace file to
                ' the screen.
                PTPresentation.ViewModels.QuoteViewStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.QuoteViewFontProperties.ButtonItemFont, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With

            With styles.quoteView.instrumentItemFont
                PTPresentation.ViewModels.QuoteViewStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.QuoteViewFontProperties.ButtonTitleFont, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With

            With styles.quoteView.overlayTextFont
                ' The overlay text font pairs with the overlay glow color set above; both come
                ' from the quoteView section.
                PTPresentation.ViewModels.QuoteViewStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.QuoteViewFontProperties.OverlayFont, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With
        End Sub

        ''' <summary>
        ''' Configures the QuoteButtonStyle singleton from two workspace sections. Background
        ''' gradients for the normal, show-ticket, double-click, one-click and RFS states, and the
        ''' pay/receive text colors, come from cashCntrl. The price-increase and price-decrease
        ''' colors, flash duration and flash mode come from priceChange. Fonts come last.
        ''' </summary>
        Public Sub SetQuoteBottonStyle(ByRef styles As workspace.PTWorkspaceStyles)

            ' Set Color.
            With styles.cashCntrl.backColorQuoteButtonTop
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.BackgroundTopColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.backColorQuoteButtonBottom
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.BackgroundBottomColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.backColorQuoteButtonShowTicketTop
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.BackgroundShowTicketTopColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.backColorQuoteButtonShowTicketBottom
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.BackgroundShowTicketBottomColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.backColorQuoteButtonDblClickTop
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.BackgroundDblClickTopColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.backColorQuoteButtonDblClickBottom
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.BackgroundDblClickBottomColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.backColorQuoteButtonClickTop
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.BackgrounOneClickTopColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.backColorQuoteButtonClickBottom
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.BackgrounOneClickBottomColor, .A, .R, .G, .B)
            End With

            ' The price-movement foreground colors are read from the priceChange section, unlike
            ' the surrounding cashCntrl colors; they are the colors the flash logic uses when a
            ' price moves up or down.
            With styles.priceChange.foreColorPriceIncreased
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.ForegroundPriceIncreased, .A, .R, .G, .B)
            End With

            With styles.priceChange.foreColorPriceDecreased
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.ForegroundPriceDecreased, .A, .R, .G, .B)
            End With

            ' The RFS top and bottom workspace colors are stored as the button's invalid-state
            ' background gradient.
            With styles.cashCntrl.backColorQuoteButtonRfsTop
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.BackgroundInvalidTopColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.backColorQuoteButtonRfsBottom
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.BackgroundInvalidBottomColor, .A, .R, .G, .B)
            End With

            ' The pay main-text color becomes the bid button foreground and the receive main-text
            ' color becomes the offer button foreground.
            With styles.cashCntrl.foreColorPayMainText
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.ForegroundBidButtonColor, .A, .R, .G, .B)
            End With

            With styles.cashCntrl.foreColorReceiveMainText
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.QuoteButtonColorProperties.ForegroundOfferButtonColor, .A, .R, .G, .B)
            End With

            ' The colorSwapDuration value is passed to SetFlashDuration unchanged; no unit
            ' conversion happens here, so the workspace value must already be in whatever unit
            ' that method expects.
            PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetFlashDuration(styles.priceChange.colorSwapDuration)
            ' Maps the workspace flash mode onto the presentation flash mode. Off stays Off and
            ' Background becomes BackgroundOnly. Any other value, including one added to the
            ' workspace enum later, falls into Case Else and becomes BackgroundAndForeground.
            Select Case styles.priceChange.flashMode
                Case workspace.PTPriceChangeStyle.FlashModes.Off
                    PTPresentation.ViewModels.QuoteButtonStyle.Instance.FlashMode = PTPresentation.ViewModels.QuoteButtonStyle.FlashModes.Off
                Case workspace.PTPriceChangeStyle.FlashModes.Background
                    PTPresentation.ViewModels.QuoteButtonStyle.Instance.FlashMode = PTPresentation.ViewModels.QuoteButtonStyle.FlashModes.BackgroundOnly
                Case Else
                    PTPresentation.ViewModels.QuoteButtonStyle.Instance.FlashMode = PTPresentation.ViewModels.QuoteButtonStyle.FlashModes.BackgroundAndForeground
            End Select

            With styles.cashCntrl.quoteButtonHeaderFont
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.QuoteButtonFontProperties.HeaderFont, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With

            With styles.cashCntrl.quoteButtonFont
                PTPresentation.ViewModels.QuoteButtonStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.QuoteButtonFontProperties.Font, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With
        End Sub


        ''' <summary>
        ''' Fills the TicketViewStyle singleton for order tickets. Gradient, panel, tab,
        ''' contingent-header, account, depth-button and confirmation colors go through
        ''' SetPropertyColor one by one. The label font and label color are then converted through
        ''' PTPresentationStyleMapper into separate family, size, style, weight, brush and color
        ''' properties, and four display flags are copied last.
        ''' </summary>
        Public Sub SetOrderFormStyle(ByRef styles As workspace.PTWorkspaceStyles)

            ' Label font and color are captured up front and applied after all colors, through the
            ' mapper rather than SetPropertyFont, so the label's size, style and weight also reach
            ' the ticket style.
            Dim labelFont = styles.orderForm.fontLabel
            Dim labelForegroundColor = styles.orderForm.foreColorLabel
            ' Set Color.
            With styles.orderForm.backColorOpenTicketTopGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.OpenTicketTopGradientColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorOpenTicketBottomGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.OpenTicketBottomGradientColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorCloseTicketTopGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.CloseTicketTopGradientColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorCloseTicketBottomGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.CloseTicketBottomGradientColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.costSummaryPanelBackgroundColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.CostSummaryPanelBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.costSummaryPanelBorderColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.CostSummaryPanelBorderColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.foreColorMainLabelText
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.MainLabelTextColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.foreColorLegAnalyticsText
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.LegAnalyticTextColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorOrderControls
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.OrderControlBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorDataDisplayBorder
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.DataDisplayBorderColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorDataDisplayTopGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.DataDisplayTopGradientColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorDataDisplayBottomGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.DataDisplayBottomGradientColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.foreColorDataDisplayText
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.DataDisplayTextColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorGroupBoxBorder
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.GroupBoxBorderColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorOuterBorder
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.OuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorTabPanelBorder
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.TabPanelBorderColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorTabItemBorder
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.TabItemBorderColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorTabSelectedTopGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.TabSelectedTopGradientColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorTabSelectedBottomGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.TabSelectedBottomGradientColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorTabUnselectedTopGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.TabUnselectedTopGradientColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorTabUnselectedBottomGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.TabUnselectedBottomGradientColor, .A, .R, .G, .B)
            End With
            With styles.orderForm.backColorTabUnselectedBottomGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.TabUnselectedBottomGradientColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.contingentHeaderTopGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.ContingentHeaderTopGradientColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.contingentHeaderBottomGradientColor
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.ContingentHeaderBottomGradientColor, .A, .R, .G, .B)
            End With
            With styles.orderForm.backColorAccountPanelBorder
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.AccountPanelBorderColor, .A, .R, .G, .B)
            End With
            With styles.orderForm.backColorIndicativeDepthButtonBorder
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.IndicativeDepthButtonBorderColor, .A, .R, .G, .B)
            End With

            ' Color for confirmation buttons 
            With styles.orderForm.backColorOrderConfirmation
                ' The order confirmation button background and the confirmation data list border
                ' and background share the ticket style, so confirmation windows follow the same
                ' workspace theme as tickets.
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.OrderConfirmationButtonBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorOrderConfirmationDataBorder
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.OrderConfirmationDataBorder, .A, .R, .G, .B)
            End With

            With styles.orderForm.backColorOrderConfirmationDataList
                PTPresentation.ViewModels.TicketViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.TicketColorProperties.OrderConfirmationDataBackground, .A, .R, .G, .B)
            End With


            ' The workspace family name is turned into a presentation font family by the mapper
            ' before assignment; only the result is stored.
            PTPresentation.ViewModels.TicketViewStyle.Instance.LabelFontFamily = PTPresentationStyleMapper.GetFontFamily(labelFont.fontFamily)
            ' The size is copied as a number without conversion, so its unit is the same as the
            ' workspace font's size.
            PTPresentation.ViewModels.TicketViewStyle.Instance.LabelFontSize = labelFont.size
            ' The single workspace style value is converted twice, once here into a font style and
            ' once below into a font weight, so a style that carries both aspects is split across
            ' the two properties.
            PTPresentation.ViewModels.TicketViewStyle.Instance.LabelFontStyle = PTPresentationStyleMapper.GetFontStyle(labelFont.style)
            PTPresentation.ViewModels.TicketViewStyle.Instance.LabelFontWeight = PTPresentationStyleMapper.GetFontWeight(labelFont.style)
            ' The same ARGB components are stored both as a brush and as a plain color; both
            ' properties are set from the same workspace value and stay in step only while both
            ' lines are kept together.
            PTPresentation.ViewModels.TicketViewStyle.Instance.LabelForeground = PTPresentationStyleMapper.GetBrush(labelForegroundColor.A, labelForegroundColor.R, labelForegroundColor.G, labelForegroundColor.B)
            PTPresentation.ViewModels.TicketViewStyle.Instance.LabelForegroundColor = PTPresentationStyleMapper.GetColorFromARGB(labelForegroundColor.A, labelForegroundColor.R, labelForegroundColor.G, labelForegroundColor.B)

            ' Display flags are copied directly; the workspace showTradingImplications flag drives
            ' the ShowMarginImplication property.
            PTPresentation.ViewModels.TicketViewStyle.Instance.ShowDottedLine = styles.orderForm.showDottedLine
            PTPresentation.ViewModels.TicketViewStyle.Instance.ShowCommission = styles.orderForm.showCommission
            PTPresentation.ViewModels.TicketViewStyle.Instance.ShowMarginImplication = styles.orderForm.showTradingImplications
            PTPresentation.ViewModels.TicketViewStyle.Instance.UsePipsStyleForSellBuyButtons = styles.orderForm.usePipsStyleForSellBuyButtons
        End Sub

        ''' <summary>
        ''' Copies the optionMap section into the OptionMapViewStyle singleton. All 27 workspace
        ''' colors are first read into locals c1 to c27 and then applied in the same order, each to
        ''' its own target property. The text block font contributes only its family and weight; no
        ''' font size or foreground color is applied for the option map here.
        ''' </summary>
        Public Sub SetOptionMapStyle(ByRef styles As workspace.PTWorkspaceStyles)
            ' Set color values.

            Dim c1 As workspace.PTXmlColor = styles.optionMap.backgroundTopGradientColor
            Dim c2 As workspace.PTXmlColor = styles.optionMap.backgroundBottomGradientColor
            Dim c3 As workspace.PTXmlColor = styles.optionMap.gridForegroundColor
            Dim c4 As workspace.PTXmlColor = styles.optionMap.gridBackgroundColor
            Dim c5 As workspace.PTXmlColor = styles.optionMap.gridColumnBackgroundColor
            Dim c6 As workspace.PTXmlColor = styles.optionMap.gridCellHeaderForegroundColor
            Dim c7 As workspace.PTXmlColor = styles.optionMap.gridCellHeader2ForegroundColor
            Dim c8 As workspace.PTXmlColor = styles.optionMap.headerRowForegroundColor
            Dim c9 As workspace.PTXmlColor = styles.optionMap.headerRowBackgroundColor
            Dim c10 As workspace.PTXmlColor = styles.optionMap.headerCellForegroundColor
            Dim c11 As workspace.PTXmlColor = styles.optionMap.headerCellBackgroundColor
            Dim c12 As workspace.PTXmlColor = styles.optionMap.rowForegroundColor
            Dim c13 As workspace.PTXmlColor = styles.optionMap.rowBackgroundColor
            Dim c14 As workspace.PTXmlColor = styles.optionMap.rowBorderColor
            Dim c15 As workspace.PTXmlColor = styles.optionMap.cellForegroundColor
            Dim c16 As workspace.PTXmlColor = styles.optionMap.cellBackgroundColor
            Dim c17 As workspace.PTXmlColor = styles.optionMap.cellMainTextColor
            Dim c18 As workspace.PTXmlColor = styles.optionMap.productTextForegroundColor
            Dim c19 As workspace.PTXmlColor = styles.optionMap.openPositionsCheckBoxForegroundColor
            Dim c20 As workspace.PTXmlColor = styles.optionMap.openPositionsCheckBoxBackgroundColor
            Dim c21 As workspace.PTXmlColor = styles.optionMap.pendingOrdersCheckBoxForegroundColor
            Dim c22 As workspace.PTXmlColor = styles.optionMap.pendingOrdersCheckBoxBackgroundColor
            Dim c23 As workspace.PTXmlColor = styles.optionMap.axesCheckBoxForegroundColor
            Dim c24 As workspace.PTXmlColor = styles.optionMap.axesCheckBoxBackgroundColor
            Dim c25 As workspace.PTXmlColor = styles.optionMap.useMidpointCheckBoxForegroundColor
            Dim c26 As workspace.PTXmlColor = styles.optionMap.useMidpointCheckBoxBackgroundColor
            Dim c27 As workspace.PTXmlColor = styles.optionMap.orderStatusBorderColor

            'Set font values.
            Dim f1 As workspace.PTXmlFont = styles.optionMap.textBlock

            'Set color values.
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.BackgroundTopGradientColor, _
                                                           c1.A, c1.R, c1.G, c1.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.BackgroundBottomGradientColor, _
                                                           c2.A, c2.R, c2.G, c2.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridForegroundColor, _
                                                           c3.A, c3.R, c3.G, c3.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridBackgroundColor, _
                                                           c4.A, c4.R, c4.G, c4.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridColumnBackgroundColor, _
                                                           c5.A, c5.R, c5.G, c5.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridCellHeaderForegroundColor, _
                                                           c6.A, c6.R, c6.G, c6.B)
            ' The second cell-header foreground color (c7) feeds the second header-row foreground,
            ' and the header-row foreground (c8) feeds the first header-row foreground on the next
            ' call.
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridHeaderRow2ForegroundColor, _
                                                           c7.A, c7.R, c7.G, c7.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridHeaderRowForegroundColor, _
                                                           c8.A, c8.R, c8.G, c8.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridHeaderRowBackgroundColor, _
                                                           c9.A, c9.R, c9.G, c9.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridHeaderRowCellForegroundColor, _
                                                           c10.A, c10.R, c10.G, c10.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridHeaderRowCellBackgroundColor, _
                                                           c11.A, c11.R, c11.G, c11.B)
            ' Row colors (c12 to c14) style the grid row cell, while cell colors (c15 to c17)
            ' style the data area inside that cell, including its main text.
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridRowCellForegroundColor, _
                                                           c12.A, c12.R, c12.G, c12.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridRowCellBackgroundColor, _
                                                           c13.A, c13.R, c13.G, c13.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridRowCellBorderColor, _
                                                           c14.A, c14.R, c14.G, c14.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridRowCellDataForegroundColor, _
                                                           c15.A, c15.R, c15.G, c15.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridRowCellDataBackgroundColor, _
                                                           c16.A, c16.R, c16.G, c16.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridRowCellDataMainTextColor, _
                                                           c17.A, c17.R, c17.G, c17.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridProductTextForegroundColor, _
                                                           c18.A, c18.R, c18.G, c18.B)
            ' The open positions, pending orders, axes and use-midpoint check boxes each take a
            ' foreground and a background color from matching workspace fields (c19 to c26).
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridOpenPositionsCheckBoxForegroundColor, _
                                                           c19.A, c19.R, c19.G, c19.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridOpenPositionsCheckBoxBackgroundColor, _
                                                           c20.A, c20.R, c20.G, c20.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridPendingOrdersCheckBoxForegroundColor, _
                                                           c21.A, c21.R, c21.G, c21.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridPendingOrdersCheckBoxBackgroundColor, _
                                                           c22.A, c22.R, c22.G, c22.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridAxesCheckBoxForegroundColor, _
                                                           c23.A, c23.R, c23.G, c23.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridAxesCheckBoxBackgroundColor, _
                                                           c24.A, c24.R, c24.G, c24.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridUseMidpointCheckBoxForegroundColor, _
                                                           c25.A, c25.R, c25.G, c25.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridUseMidpointCheckBoxBackgroundColor, _
                                                           c26.A, c26.R, c26.G, c26.B)
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.OptionMapViewColorProperties.GridOrderStatusBorderColor, _
                                                           c27.A, c27.R, c27.G, c27.B)

            'Set font values.
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.TextBlockFontFamily = PTPresentationStyleMapper.GetFontFamily(f1.fontFamily)
            ' The weight is derived from the text block's style value by the mapper; the style
            ' value is not applied as a font style for this view.
            PTPresentation.ViewModels.OptionMapViewStyle.Instance.TextBlockFontWeight = PTPresentationStyleMapper.GetFontWeight(f1.style)
        End Sub

        ''' <summary>
        ''' Configures the CalendarStyle singleton. The header date format string is copied first,
        ''' then colors for the body, header bands, navigation buttons in normal, hover and pressed
        ''' states, days-of-week strip, day buttons in pressed, highlighted and selected states and
        ''' today's border, then the body, header and week-name fonts.
        ''' </summary>
        Public Sub SetCalendarStyle(ByRef styles As workspace.PTWorkspaceStyles)
            ' Set color values.
            PTPresentation.ViewModels.CalendarStyle.Instance.HeaderDateFormat = styles.calendar.headerDateFormat
            With styles.calendar.bodyBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.BodyBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.bodyBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.BodyBackgroundColor, .A, .R, .G, .B)
            End With

            ' The header is built from several bands: one outer border plus top, top-middle,
            ' bottom-middle and bottom inner borders and backgrounds, each with its own workspace
            ' field.
            With styles.calendar.headerOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.HeaderBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.headerTopInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.HeaderTopInnerBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.headerTopMiddleInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.HeaderTopMiddleInnerBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.headerBottomMiddleInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.HeaderBottomMiddleInnerBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.headerBottomInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.HeaderBottomInnerBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.headerTopBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.HeaderTopBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.headerTopMiddleBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.HeaderTopMiddleBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.headerBottomMiddleBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.HeaderBottomMiddleBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.headerBottomBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.HeaderBottomBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.headerBackgroundTextColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.HeaderForegroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonBorderColor, .A, .R, .G, .B)
            End With

            ' Hover state of the navigation buttons uses four outer borders, four inner borders
            ' and four background bands.
            With styles.calendar.navigationButtonHoverTopOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverTopOuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverTopMiddleOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverTopMiddleOuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverBottomMiddleOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverBottomMiddleOuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverBottomOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverBottomOuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverTopInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverTopInnerBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverTopMiddleInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverTopMiddleInnerBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverBottomMiddleInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverBottomMiddleInnerBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverBottomInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverBottomInnerBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverTopBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverTopBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverTopMiddleBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverTopMiddleBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverBottomMiddleBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverBottomMiddleBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverBottomBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverBottomBackgroundColor, .A, .R, .G, .B)
            End With

            ' Pressed state uses four outer borders but a single inner border, and five background
            ' bands: top, top-middle, middle, bottom-middle and bottom.
            With styles.calendar.navigationButtonPressedTopOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonPressedTopOuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonPressedTopMiddleOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonPressedTopMiddleOuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonPressedBottomMiddleOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonPressedBottomMiddleOuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonPressedBottomOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonPressedBottomOuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonPressedInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonPressedInnerBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonPressedTopBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonPressedTopBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonPressedTopMiddleBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonPressedTopMiddleBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonPressedMiddleBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonPressedMiddleBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonPressedBottomMiddleBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonPressedBottomMiddleBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonPressedBottomBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonPressedBottomBackgroundColor, .A, .R, .G, .B)
            End With

            ' Icon colors come in foreground and background pairs for the normal, hover and
            ' pressed states of the navigation buttons.
            With styles.calendar.navigationButtonForegroundIconColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonForegroundIconColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonBackgroundIconColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonBackgroundIconColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverForegroundIconColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverForegroundIconColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonHoverBackgroundIconColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonHoverBackgroundIconColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonPressedForegroundIconColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonPressedForegroundIconColor, .A, .R, .G, .B)
            End With

            With styles.calendar.navigationButtonPressedBackgroundIconColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.NavigationButtonPressedBackgroundIconColor, .A, .R, .G, .B)
            End With

            With styles.calendar.daysOfWeekBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DaysOfWeekBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.daysOfWeekOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DaysOfWeekOuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.daysOfWeekInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DaysOfWeekInnerBorderColor, .A, .R, .G, .B)
            End With

            ' Day buttons have separate pressed, highlighted and selected looks. Pressed has four
            ' background bands, while highlighted and selected each have two.
            With styles.calendar.dayButtonPressedOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonPressedOuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonPressedInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonPressedInnerBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonPressedTopBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonPressedTopBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonPressedTopMiddleBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonPressedTopMiddleBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonPressedBottomMiddleBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonPressedBottomMiddleBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonPressedBottomBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonPressedBottomBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonHighlightedOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonHighlightedOuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonHighlightedInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonHighlightedInnerBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonHighlightedTopBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonHighlightedTopBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonHighlightedBottomBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonHighlightedBottomBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonSelectedOuterBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonSelectedOuterBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonSelectedInnerBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonSelectedInnerBorderColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonSelectedTopBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonSelectedTopBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.dayButtonSelectedBottomBackgroundColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.DayButtonSelectedBottomBackgroundColor, .A, .R, .G, .B)
            End With

            With styles.calendar.todayBorderColor
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyColor(PTPresentation.ViewModels.CalendarColorProperties.TodayBorderColor, .A, .R, .G, .B)
            End With

            ' Set font values.
            With styles.calendar.bodyFont
                ' Calendar fonts pass only the family and foreground ARGB, like the other
                ' SetPropertyFont calls in this module.
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.CalendarFontProperties.BodyFont, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With

            With styles.calendar.headerFont
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.CalendarFontProperties.HeaderFont, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With

            With styles.calendar.weekNameFont
                PTPresentation.ViewModels.CalendarStyle.Instance.SetPropertyFont(PTPresentation.ViewModels.CalendarFontProperties.WeekNameFont, .fontFamily, .foreColor.A, .foreColor.R, .foreColor.G, .foreColor.B)
            End With
        End Sub


        ''' <summary>
        ''' Binds one QuoteViewModel to the application. The constructor subscribes to application
        ''' price, preference, culture and host form events and pushes the current price. Unbind
        ''' releases those subscriptions. Quotes are rebuilt under mMonitorLock from company prices,
        ''' and user actions on the view become order tickets or silent single-quote orders.
        ''' Equality and hash code follow the view model, so two adapters on the same view model
        ''' count as the same entry in sets and dictionaries.
        ''' </summary>
        Public Class QuoteAdapter
            ''' <summary>
            ''' Serializes quote updates that can arrive from price events, the asynchronous refresh
            ''' started on VisibleChanged, culture changes and, in OptionQuoteAdapter, the expiry
            ''' timer and settings updates. Monitor locks are re-entrant on the same thread, so
            ''' nested SyncLocks on this object (OnUpdatePrices into the option ToQuoteBuilder) do
            ''' not deadlock.
            ''' </summary>
            Protected mMonitorLock As New Object
            ''' <summary>
            ''' The form hosting the view. Its Visible flag gates price updates, and its
            ''' VisibleChanged event triggers a refresh when the form is shown again.
            ''' </summary>
            Public hostForm As Form
            Public ReadOnly ViewModel As PTPresentation.ViewModels.QuoteViewModel
            ''' <summary>
            ''' Converts order-result success codes to response reasons when silent single-quote
            ''' orders build their confirmations.
            ''' </summary>
            Public ReadOnly ResponseConverter As New PTActivitySuccessEnumToResponseCodeConverter

            ''' <summary>
            ''' Factory that picks the adapter type from the view model's runtime type: an
            ''' OptionQuoteViewModel gets an OptionQuoteAdapter with option chain support, and
            ''' anything else gets a plain QuoteAdapter. Callers should create adapters through here
            ''' so option views are not bound to the spot-only behaviour.
            ''' </summary>
            Public Shared Function NewInstance(ByVal quoteViewModel As PTPresentation.ViewModels.QuoteViewModel, ByRef hostForm As Form) As QuoteAdapter
                If TypeOf quoteViewModel Is PTPresentation.ViewModels.OptionQuoteViewModel Then
                    Return New OptionQuoteAdapter(quoteViewModel, hostForm)
                End If

                Return New QuoteAdapter(quoteViewModel, hostForm)
            End Function

            ''' <summary>
            ''' ViewModel is assigned before AddEventHandlers because the handlers attach to
            ''' ViewModel.Action_Performed. AddEventHandlers is overridable, so for an
            ''' OptionQuoteAdapter its override runs here, before the derived constructor body. The
            ''' current company prices are then pushed through OnUpdatePrices. A missing price
            ''' clears the quote, and a hidden host form leaves it untouched until VisibleChanged
            ''' refreshes it.
            ''' </summary>
            Public Sub New(ByVal quoteViewModel As PTPresentation.ViewModels.QuoteViewModel, ByRef hostForm As Form)
                ViewModel = quoteViewModel
                Dim quoteCurrency As String = ShortName(quoteViewModel)
                Me.hostForm = hostForm
                AddEventHandlers()
                OnUpdatePrices(Models.Application.ApplicationModel.FxbRemoteCurrent.CompanyPrices(quoteCurrency))

                ' Order mode and amount start from the account's tradingDefaults. Later changes
                ' arrive through PreferencesChanged, which reads TradingProperties instead.
                ViewModel.OrderMode = Main.config.GetAccountInfo(Base.PTUser.currentUser).tradingDefaults.orderMode
                ViewModel.IsCustomer = Base.PTUser.currentUser.isCustomer
                ViewModel.Amount = Main.config.GetAccountInfo(Base.PTUser.currentUser).tradingDefaults.orderSize
                ' The chart menu is shown only when the application reports premium chart access
                ' at construction time; this value is not refreshed later.
                ViewModel.IsChartMenuVisible = Main.ptApplication.CanViewPremiumCharts
            End Sub

            ''' <summary>
            ''' Detaches every handler added in the constructor. Application-wide events hold
            ''' references to their subscribers, so an adapter that is never unbound stays alive and
            ''' keeps updating its view model.
            ''' </summary>
            Public Sub Unbind()
                RemoveEventHandlers()
            End Sub

            ''' <summary>
            ''' The instrument ID of the view model's quote request. It serves both as the key for
            ''' company price lookups and as the symbol compared against incoming price updates.
            ''' </summary>
            Public Shared ReadOnly Property ShortName(ByVal quoteViewModel As PTPresentation.ViewModels.QuoteViewModel) As String
                Get
                    Return quoteViewModel.QuoteRequest.Instrument.ID
                End Get
            End Property

            ''' <summary>
            ''' Builds the bid/offer part of a quote, returning Nothing for a missing price. Each
            ''' new tick pairs the updated spot price with the previous tick of the same side from
            ''' the view model's current quote. Before any quote exists, a default PriceTick stands
            ''' in as the previous one. OptionQuoteAdapter calls this through MyBase and then adds
            ''' the option chain to the builder.
            ''' </summary>
            Protected Overridable Function ToQuoteBuilder(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices) As Models.QuoteFactory.Builder
                If companyPrice Is Nothing Then Return Nothing

                Dim bidTick = New Models.PriceTick()
                Dim oldOfferTick = New Models.PriceTick()

                Dim existingQuote = ViewModel.Quote
                If (existingQuote IsNot Nothing) Then
                    bidTick = existingQuote.Bid
                    oldOfferTick = existingQuote.Offer
                End If

                ' GetUpdatedSpotPrice is evaluated separately for the bid and for the ask, so the
                ' two sides come from two calls on the same company price.
                Dim newBidTick = New Models.PriceTick(PricesDataProvider.GetUpdatedSpotPrice(companyPrice).Bid, bidTick)
                Dim newOfferTick = New Models.PriceTick(PricesDataProvider.GetUpdatedSpotPrice(companyPrice).Ask, oldOfferTick)

                Return Models.QuoteFactory.ToBuilder(newBidTick, newOfferTick)
            End Function

            ''' <summary>
            ''' Handler for the application-wide price event, which fires for every symbol, so
            ''' updates are filtered by instrument ID. A Nothing price clears the quote even while
            ''' the form is hidden, because that check precedes the visibility check. A hidden form
            ''' skips the update entirely. Matching uses String.Equals, an ordinal case-sensitive
            ''' comparison: "ABC" and "abc" do not match here, unlike InstrumentAdapter's
            ''' case-insensitive checks.
            ''' </summary>
            Public Sub OnUpdatePrices(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices)
                SyncLock mMonitorLock
                    If companyPrice Is Nothing Then
                        ViewModel.Quote = Nothing
                        Exit Sub
                    End If

                    If Not hostForm.Visible Then
                        Exit Sub
                    End If

                    Dim symbol = companyPrice.Prices.Symbol
                    Dim quoteRequest = ViewModel.QuoteRequest
                    If (quoteRequest.Instrument.ID.Equals(symbol)) Then
                        UpdateQuote(companyPrice, quoteRequest)
                    End If
                End SyncLock
            End Sub

            ''' <summary>
            ''' Turns a company price into a quote for the given request and publishes it. Build
            ''' failures are logged at ERROR level and leave the existing quote in place. A Nothing
            ''' builder from ToQuoteBuilder also ends up in that Catch, because calling Build on it
            ''' raises an exception. Only a successfully built, non-Nothing quote is assigned, and
            ''' only then does the ProcessQuote hook run.
            ''' </summary>
            Protected Sub UpdateQuote(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices, _
                                      ByVal request As Models.IQuoteRequest)
                Dim prevBuilder As Models.QuoteFactory.Builder = ToQuoteBuilder(companyPrice)

                Dim quote As Models.IQuote = Nothing
                Try
                    quote = prevBuilder.Build(request)
                Catch ex As Exception
                    Models.Application.ApplicationModel.Logger.WriteToLog(ex.ToString, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.ERROR)
                End Try

                If quote IsNot Nothing Then
                    ViewModel.Quote = quote
                    ProcessQuote()
                End If
            End Sub

            ''' <summary>
            ''' Hook run right after a new quote is assigned to the view model, still inside the
            ''' caller's lock when reached from OnUpdatePrices. The base version does nothing;
            ''' OptionQuoteAdapter uses it to refresh days to expiry.
            ''' </summary>
            Protected Overridable Sub ProcessQuote()

            End Sub

            ''' <summary>
            ''' Subscribes to the view model's action, the current account's trading property
            ''' changes, application price updates, module culture changes and the host form's
            ''' visibility. RemoveEventHandlers must mirror this list exactly. Removal relies on
            ''' AddressOf producing equal delegates and on GetAccountInfo returning the same
            ''' TradingProperties object at unbind time.
            ''' </summary>
            Protected Overridable Sub AddEventHandlers()
                Dim app = Main.ptApplication
                AddHandler ViewModel.Action_Performed, AddressOf QuoteViewModel_ActionPerformed
                AddHandler Main.config.GetAccountInfo(Base.PTUser.currentUser).TradingProperties.PropertyChanged, AddressOf PreferencesChanged
                AddHandler app.OnApplicationUpdatePrice, AddressOf OnUpdatePrices
                AddHandler PTPresentationAdapters.CultureChaged, AddressOf OnCultureChanged
                AddHandler hostForm.VisibleChanged, AddressOf HostForm_VisibleChanged
            End Sub

            ''' <summary>
            ''' Ignores events from a disposed form. When the form becomes visible, it looks up the
            ''' current prices and runs OnUpdatePrices on a thread-pool thread through the
            ''' delegate's BeginInvoke, so the UI thread does not wait for the quote to build.
            ''' Failures in starting that call are swallowed. Asynchronous delegate invocation is
            ''' supported on .NET Framework only.
            ''' </summary>
            Private Sub HostForm_VisibleChanged(sender As Object, e As EventArgs)
                If hostForm.IsDisposed Then
                    Exit Sub
                End If
                If hostForm.Visible Then
                    Try
                        Dim paircompanyprices As FxBPricesInterfaces.ICompanyPrices = Models.Application.ApplicationModel.FxbRemoteCurrent.CompanyPrices(QuoteAdapter.ShortName(ViewModel))
                        Dim updateDeligate As New UpdatePriceDeligate(AddressOf OnUpdatePrices)
                        ' The delegate itself is passed as the async state so the callback can
                        ' call EndInvoke on the same instance.
                        updateDeligate.BeginInvoke(paircompanyprices, AddressOf UpdatePriceCallbackMethod, updateDeligate)
                    Catch ex As Exception
                    End Try
                End If


            End Sub

            ''' <summary>
            ''' Mirrors OnUpdatePrices exactly, including the ByRef parameter, so AddressOf can bind
            ''' to it.
            ''' </summary>
            Private Delegate Sub UpdatePriceDeligate(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices)

            ''' <summary>
            ''' Completes the asynchronous call started on VisibleChanged. EndInvoke frees the
            ''' call's resources and rethrows any exception OnUpdatePrices raised on the worker
            ''' thread. The ByRef argument receives the parameter's final value, which is discarded.
            ''' </summary>
            Private Sub UpdatePriceCallbackMethod(ByVal ar As IAsyncResult)
                Dim del As UpdatePriceDeligate = CType(ar.AsyncState, UpdatePriceDeligate)
                Dim obj As FxBPricesInterfaces.ICompanyPrices = Nothing
                del.EndInvoke(obj, ar)
            End Sub


            ''' <summary>
            ''' Removes the same handlers AddEventHandlers added; a handler left attached keeps this
            ''' adapter reachable from the application objects.
            ''' </summary>
            Protected Overridable Sub RemoveEventHandlers()
                Dim app = Main.ptApplication
                RemoveHandler ViewModel.Action_Performed, AddressOf QuoteViewModel_ActionPerformed
                RemoveHandler Main.config.GetAccountInfo(Base.PTUser.currentUser).TradingProperties.PropertyChanged, AddressOf PreferencesChanged
                RemoveHandler Main.ptApplication.OnApplicationUpdatePrice, AddressOf OnUpdatePrices
                RemoveHandler PTPresentationAdapters.CultureChaged, AddressOf OnCultureChanged
                RemoveHandler hostForm.VisibleChanged, AddressOf HostForm_VisibleChanged
            End Sub

            ''' <summary>
            ''' Reacts only to the "orderMode" and "orderSize" property names, matched
            ''' case-sensitively; other names are ignored. New values are re-read from the account's
            ''' TradingProperties instead of being taken from the event, so the view model gets the
            ''' current stored value.
            ''' </summary>
            Public Sub PreferencesChanged(ByVal source As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
                If (e.PropertyName.Equals("orderMode")) Then
                    Dim value As Models.OrderMode = Main.config.GetAccountInfo(Base.PTUser.currentUser).TradingProperties.orderMode
                    ViewModel.OrderMode = value
                ElseIf (e.PropertyName.Equals("orderSize")) Then
                    Dim value As Integer = Main.config.GetAccountInfo(Base.PTUser.currentUser).TradingProperties.orderSize
                    ViewModel.Amount = value
                End If
            End Sub

            ''' <summary>
            ''' Two adapters are equal when their view models are equal, and anything that is not a
            ''' QuoteAdapter compares unequal. GetHashCode below uses the same view model, keeping
            ''' hashing consistent with equality.
            ''' </summary>
            Public Overrides Function Equals(obj As Object) As Boolean
                Dim other As QuoteAdapter = TryCast(obj, QuoteAdapter)
                If other IsNot Nothing Then
                    Return Me.ViewModel.Equals(other.ViewModel)
                Else
                    Return False
                End If
            End Function

            Public Overrides Function GetHashCode() As Integer
                Return ViewModel.GetHashCode()
            End Function

            ''' <summary>
            ''' Re-publishes the same quote by assigning Nothing and then the previous object. The
            ''' Quote property therefore changes twice, and anything reacting to a change of Quote
            ''' re-reads and re-formats it under the new culture, even though the quote object is
            ''' unchanged.
            ''' </summary>
            Private Sub OnCultureChanged(ByVal sender As Object, ByVal e As EventArgs)
                SyncLock mMonitorLock
                    Dim prevQuote = ViewModel.Quote
                    ViewModel.Quote = Nothing
                    ViewModel.Quote = prevQuote
                End SyncLock
            End Sub


            ''' <summary>
            ''' Handles a trade action raised by the quote view. Permissions are checked and the
            ''' order is built with the account number. Cash and option orders are then told apart.
            ''' Orders that are not single-quote, or come from non-customers, open a pre-filled
            ''' ticket. A customer's single-quote cash order in a single-price mode executes
            ''' silently and shows confirmations. Other single-quote orders fall back to a ticket.
            ''' Any exception is logged at DEBUG_INFO level, so failures here do not interrupt the
            ''' user.
            ''' </summary>
            Private Sub QuoteViewModel_ActionPerformed(ByVal sender As Object, ByVal e As PTPresentation.ViewModels.OrderArgs)
                Try
                    ' Exits when the user may trade neither cash nor options. Both flags are read
                    ' because And does not short-circuit. The per-type permission checks follow
                    ' once the order type is known.
                    If Not Base.PTUser.currentUser.AllowCashTrading And Not Base.PTUser.currentUser.AllowOptionTrading Then
                        Exit Sub
                    End If
                    Dim account As ProTrader.config.PTConfiguration.PTAccountWorkspaces = Main.config.GetAccountInfo(Base.PTUser.currentUser)
                    ' The view's order is rebuilt through OrderFactory with the current account
                    ' number as a string, so downstream code sees the account the user is logged
                    ' into.
                    Dim order As Models.IPTOrder = Models.OrderFactory.ToBuilder(e.Order).Account(account.accountNumber.ToString()).Build()

                    ' An order counts as an option order exactly when it implements
                    ' IDerivativeOrder; every branch below depends on this flag.
                    Dim bIsOptionOrder = TypeOf order Is Models.IDerivativeOrder

                    If (bIsOptionOrder AndAlso Not Base.PTUser.currentUser.AllowOptionTrading) Then
                        'option trading is not permitted
                        Exit Sub
                    End If
                    If (Not bIsOptionOrder AndAlso Not Base.PTUser.currentUser.AllowCashTrading) Then
                        'cash trading is not permitted
                        Exit Sub
                    End If

                    Dim instrumentId As String = ShortName(ViewModel)

                    If instrumentId Is Nothing Then
                        Exit Sub
                    End If
                    ' Or evaluates both sides. A ticket opens when the order type is anything
                    ' other than single-quote, or when the user is not a customer. Only a
                    ' customer's single-quote order reaches the Else branch.
                    If ((order.OrderType <> BridgeTraderInterfaces.BridgeTraderOrderType.BT_ORDER_Single_Quote) _
                        Or (Not Base.PTUser.currentUser.isCustomer)) Then
                        'if we have a button click or the user is not a customer, then take the old behavior - open a ticket

                        Dim orderForm As Base.IOrderForm = Main.mainForm.GetOrderForm()

                        ' Defaults for a non-option ticket: SWAP option type, zero strike, empty
                        ' tenor and no option instrument. For options, the strike and tenor come
                        ' from the order, and the type becomes PUT only for a put side, otherwise
                        ' staying SWAP.
                        Dim fxbOptionType = FxBPricesInterfaces.fxbOptionType.FxbotSWAP ' Assume it is forward.
                        Dim fxbStrike As Double = 0.0
                        Dim fxbDaysToExpiry As String = ""
                        Dim fxbOption As Models.IOption = Nothing

                        If bIsOptionOrder Then
                            ' If option, we need to get the values properly.

                            Dim option_ As Models.IDerivativeOrder = CType(order, Models.IDerivativeOrder)
                            fxbOption = CType(order.Instrument, Models.IOption)

                            ' Set Strike/Tenor.

                            fxbStrike = option_.Strike
                            If (option_.OptionSide = BridgeTraderInterfaces.BridgeTraderOptionType.BT_PUT_OPTION) Then
                                fxbOptionType = FxBPricesInterfaces.fxbOptionType.FxbotPUT
                            End If

                            fxbDaysToExpiry = fxbOption.TenorValue
                        End If

                        ' Maps the order side onto a ticket operation. Buy opens a Buy ticket
                        ' priced from the quote's bid and Sell a Sell ticket priced from its
                        ' offer, so both need a current quote. Straddle and Strangle open Straddle
                        ' or Strangle tickets for options, but plain Buy or Sell tickets for cash.
                        ' A side matching none of these cases skips InitializeForm, yet the form
                        ' is still displayed.
                        Select Case order.Side
                            Case Models.Side.Buy
                                orderForm.InitializeForm(Models.PTOrderOperationType.Buy, _
                                                          ViewModel.Quote.Bid.Price, _
                                                           instrumentId, Convert.ToInt32(ViewModel.Amount))
                            Case Models.Side.Sell
                                orderForm.InitializeForm(Models.PTOrderOperationType.Sell, _
                                                           ViewModel.Quote.Offer.Price, _
                                                           instrumentId, Convert.ToInt32(ViewModel.Amount))
                            Case Models.Side.Straddle
                                If bIsOptionOrder Then
                                    orderForm.InitializeForm(Models.PTOrderOperationType.Straddle, _
                                                              instrumentId, Convert.ToInt32(ViewModel.Amount), _
                                                              Nothing, fxbOptionType, _
                                                              fxbStrike, fxbDaysToExpiry)
                                Else
                                    orderForm.InitializeForm(Models.PTOrderOperationType.Buy, _
                                                              instrumentId, Convert.ToInt32(ViewModel.Amount), _
                                                              Nothing, FxBPricesInterfaces.fxbOptionType.FxbotSWAP, _
                                                              0.0, "")

                                End If
                            Case Models.Side.Strangle
                                If bIsOptionOrder Then
                                    orderForm.InitializeForm(Models.PTOrderOperationType.Strangle, _
                                                              instrumentId, Convert.ToInt32(ViewModel.Amount), _
                                                              Nothing, fxbOptionType, fxbStrike, fxbDaysToExpiry)
                                Else
                                    orderForm.InitializeForm(Models.PTOrderOperationType.Sell, _
                                                             instrumentId, Convert.ToInt32(ViewModel.Amount), _
                                                             Nothing, FxBPricesInterfaces.fxbOptionType.FxbotSWAP, _
                                                             0.0, "")
                                End If
                        End Select

                        ' Runs for every side, including sides the Select Case did not initialize.
                        orderForm.DisplayForm()
                    Else 'This is a Single Price Quote and we are allowing the user to execute a spread order without showing a ticket or going through the confirmation.
                        ' Silent execution needs a cash order not flagged ForceShowTicket, a
                        ' customer user and an account order mode of SinglePriceQuote or
                        ' SinglePriceOrder. Any other combination drops through to the ticket
                        ' fallback below.
                        If Not bIsOptionOrder Then
                            If order.ForceShowTicket = False AndAlso Base.PTUser.currentUser.isCustomer = True Then
                                If (account.tradingDefaults.orderMode = Models.OrderMode.SinglePriceQuote) _
                                        OrElse (account.tradingDefaults.orderMode = Models.OrderMode.SinglePriceOrder) Then
                                    Dim myQuote As Models.IQuote = ViewModel.Quote


                                    ' Execute the spread trade silently.
                                    Dim executedTransactionNumber As Long = 0
                                    Dim clsTempOrder As New Base.PTOrder(Main.ptApplication)
                                    ' The silent order buys by default and sells only for the
                                    ' Strangle side, so Straddle and any other side buy.
                                    Dim bsBuySell As BridgeTraderInterfaces.BridgeTraderBuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.BT_BUY

                                    ' Price comes from the order itself, and quantity from the
                                    ' view model's amount converted to Int32 (rounded to the
                                    ' nearest integer, with halves going to the even neighbour).
                                    ' Strike, option side, date and limit offset are fixed
                                    ' arguments for this cash path, passed to OpenOrder unchanged.
                                    Dim Price As Double = order.Price
                                    Dim Quantity As Integer = Convert.ToInt32(ViewModel.Amount)
                                    Dim optionStrike As Double = 0.0
                                    Dim optionSide As BridgeTraderInterfaces.BridgeTraderOptionType = BridgeTraderInterfaces.BridgeTraderOptionType.BT_SWAP
                                    Dim lastNDF As Date = DateSerial(1990, 1, 1)
                                    Dim limitOffset As Double = -1
                                    If (order.Side = Models.Side.Strangle) Then
                                        bsBuySell = BridgeTraderInterfaces.BridgeTraderBuyIndicator.BT_SELL
                                    End If


                                    ' SinglePriceOrder mode sends the order as single_click, and
                                    ' SinglePriceQuote mode switches it to double_click.
                                    Dim orderMethod As Base.PTOrder.orderMethods = Base.PTOrder.orderMethods.single_click

                                    If (account.tradingDefaults.orderMode = Models.OrderMode.SinglePriceQuote) Then
                                        orderMethod = Base.PTOrder.orderMethods.double_click
                                    End If

                                    ' Places a Day order of the single-quote type with no hedge;
                                    ' the results are read from clsTempOrder.mOrderResults
                                    ' afterwards.
                                    clsTempOrder.OpenOrder(bsBuySell, BridgeTraderInterfaces.BridgeTraderOrderType.BT_ORDER_Single_Quote, _
                                                           BridgeTraderInterfaces.BridgeTraderTimeInForce.BT_TIME_IN_FORCE_Day, instrumentId, _
                                                         Price, Quantity, executedTransactionNumber, optionStrike, optionSide, _
                                                           lastNDF, limitOffset, _
                                                         New Base.PTOrder.extraDataParams(orderMethod), FxBPricesInterfaces.HedgeType.None, False)

                                    ' Each non-Nothing result gets its own non-modal confirmation
                                    ' window. Its success code is converted to a status code and
                                    ' then to a response code, and the confirmation carries the
                                    ' result's transaction number and settled price, a Confirmed
                                    ' status and the server time.
                                    For Each orderResult As BridgeTraderInterfaces.IOrderResult In clsTempOrder.mOrderResults
                                        If Not (orderResult Is Nothing) Then
                                            Dim aOrderConfirmation As ProTrader.Forms.PTFormOrderConfirmationHost = New ProTrader.Forms.PTFormOrderConfirmationHost(False)
                                            Dim orderStatusCode = ResponseConverter.Convert(orderResult.SuccessCode)
                                            Dim responseCode = Models.OrderUtils.ToResponseCode(orderStatusCode)
                                            Dim objOrderConfirm = New Models.OrderConfirmation(order, orderResult.TransactionNumber.ToString, _
                                                                                               responseCode, _
                                                                                               orderStatusCode, _
                                                                                               Models.OrderStatus.Confirmed, _
                                                                                               orderResult.SettledPrice, _
                                                                                               Main.ptApplication.GetServerTime())
                                            aOrderConfirmation.SetOrderConfirmation(objOrderConfirm)
                                            aOrderConfirmation.ShowNonModalOnTop()
                                        End If
                                    Next
                                    ' Leaves after silent execution, even when no results came
                                    ' back, so the ticket fallback below never opens for an
                                    ' executed order.
                                    Exit Sub
                                End If
                            End If
                        End If
                        ' Execute ourside of RFS.
                        If (Not bIsOptionOrder) Then
                            ' Ticket fallback for single-quote cash orders that were not executed
                            ' silently. Straddle maps to a Buy ticket and Strangle to a Sell
                            ' ticket. Any other side displays the form without initializing it.
                            Dim aOrderForm As Base.IOrderForm = Main.mainForm.GetOrderForm()

                            If order.Side = Models.Side.Straddle Then
                                aOrderForm.InitializeForm(Models.PTOrderOperationType.Buy, _
                                                          instrumentId, _
                                                          Convert.ToInt32(ViewModel.Amount), _
                                                          Nothing, FxBPricesInterfaces.fxbOptionType.FxbotSWAP, 0.0, "")
                            ElseIf order.Side = Models.Side.Strangle Then
                                aOrderForm.InitializeForm(Models.PTOrderOperationType.Sell, _
                                                          instrumentId, _
                                                          Convert.ToInt32(ViewModel.Amount), _
                                                          Nothing, FxBPricesInterfaces.fxbOptionType.FxbotSWAP, 0.0, "")
                            End If
                            aOrderForm.DisplayForm()
                        Else 'This is an option
                            ' Option single-quote orders always open a ticket here. The strike and
                            ' tenor come from the order and its option instrument, and the option
                            ' type is PUT for a put side and SWAP otherwise.
                            Dim anOrderForm As Base.IOrderForm = Main.mainForm.GetOrderForm()
                            Dim anOption As Models.IDerivativeOrder = CType(order, Models.IDerivativeOrder)
                            Dim fxbOptInstr As Models.IOption = CType(order.Instrument, Models.IOption)
                            Dim fxbStrike As Double = anOption.Strike

                            Dim fxbOptionType As FxBPricesInterfaces.fxbOptionType = FxBPricesInterfaces.fxbOptionType.FxbotSWAP ' Assume it is forward.

                            If (anOption.OptionSide = BridgeTraderInterfaces.BridgeTraderOptionType.BT_PUT_OPTION) Then
                                fxbOptionType = FxBPricesInterfaces.fxbOptionType.FxbotPUT
                            End If
                            Dim operationType As Models.PTOrderOperationType
                            ' In the option path, Buy maps to Straddle just as Straddle does.
                            ' Every other side maps to Strangle.
                            If (order.Side = Models.Side.Straddle) OrElse (order.Side = Models.Side.Buy) Then
                                operationType = Models.PTOrderOperationType.Straddle
                            Else
                                operationType = Models.PTOrderOperationType.Strangle
                            End If
                            anOrderForm.InitializeForm(operationType, _
                                                        instrumentId, _
                                                        Convert.ToInt32(ViewModel.Amount), _
                                                        Nothing, fxbOptionType, fxbStrike, fxbOptInstr.TenorValue)
                            anOrderForm.DisplayForm()

                        End If
                    End If
                Catch ex As Exception
                    ' Exceptions from the whole action are logged at DEBUG_INFO, not ERROR, and
                    ' the action simply ends.
                    Models.Application.ApplicationModel.Logger.WriteToLog(ex.ToString, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.DEBUG_INFO)
                End Try
            End Sub
        End Class


        ''' <summary>
        ''' Quote adapter for option views. Its ToQuoteBuilder attaches an option chain built from
        ''' call and put quote ranges for the instrument's tenor, and keeps the first call quote so
        ''' days to expiry can be refreshed by the main form's timer. It also rebuilds the quote on
        ''' settings and configuration updates, bypassing the base class's visibility check.
        ''' </summary>
        Public Class OptionQuoteAdapter
            Inherits QuoteAdapter
            Private priceCalls() As Models.PricePair
            Private pricePuts() As Models.PricePair
            Private strikes() As Integer
            ''' <summary>
            ''' First call quote from the most recent chain build; UpdateDaysToExpiry reads it. It
            ''' stays Nothing until ToQuoteBuilder has run once, and until then the days-to-expiry
            ''' refresh does nothing.
            ''' </summary>
            Private optionQuote As FxBPricesInterfaces.IOptionQuote

            ''' <summary>
            ''' The base constructor already runs this class's AddEventHandlers and ToQuoteBuilder
            ''' overrides, so the chain is built before this constructor body runs.
            ''' </summary>
            Public Sub New(ByVal quoteViewModel As PTPresentation.ViewModels.QuoteViewModel, ByRef hostForm As Form)
                MyBase.New(quoteViewModel, hostForm)
            End Sub

            ''' <summary>
            ''' Refreshes days to expiry first, so a freshly assigned option quote shows a current
            ''' value without waiting for the next timer tick.
            ''' </summary>
            Protected Overrides Sub ProcessQuote()
                UpdateDaysToExpiry()
                MyBase.ProcessQuote()
            End Sub

            ''' <summary>
            ''' Writes the whole number of days to expiry from the stored option quote into the
            ''' current quote. It acts only when both exist and the quote is an IPTOptionQuote.
            ''' Invariant culture keeps the digits culture-neutral, so 12 becomes "12" under any
            ''' language. Exceptions are swallowed, and the lock keeps this from interleaving with a
            ''' quote rebuild.
            ''' </summary>
            Private Sub UpdateDaysToExpiry()
                SyncLock mMonitorLock
                    If optionQuote IsNot Nothing Then
                        If ViewModel.Quote IsNot Nothing Then
                            If TypeOf ViewModel.Quote Is Models.IPTOptionQuote Then
                                Try
                                    CType(ViewModel.Quote, Models.IPTOptionQuote).DaysToExpiry = optionQuote.DaysToExpireWhole.ToString(Globalization.CultureInfo.InvariantCulture)
                                Catch ex As Exception
                                End Try
                            End If

                        End If
                    End If
                End SyncLock
            End Sub

            ''' <summary>
            ''' Driven by the main form's days-to-expiry timer event, so updates follow that timer's
            ''' interval.
            ''' </summary>
            Private Sub Timer_Tick(sender As Object, e As EventArgs)
                UpdateDaysToExpiry()
            End Sub
            ''' <summary>
            ''' Adds the timer, configuration and settings handlers before the base ones.
            ''' RemoveEventHandlers removes them in reverse order, which keeps the two lists easy to
            ''' compare.
            ''' </summary>
            Protected Overrides Sub AddEventHandlers()
                AddHandler Main.mainForm.OptionQuoteDaysToExpiryTimerTick, AddressOf Timer_Tick
                AddHandler Main.ptApplication.OnConfigurationUpdate, AddressOf OnConfigurationUpdate
                AddHandler Main.ptApplication.OnApplicationUpdateSettings, AddressOf OnUpdateSettings
                MyBase.AddEventHandlers()
            End Sub

            Protected Overrides Sub RemoveEventHandlers()
                RemoveHandler Main.ptApplication.OnApplicationUpdateSettings, AddressOf OnUpdateSettings
                RemoveHandler Main.ptApplication.OnConfigurationUpdate, AddressOf OnConfigurationUpdate
                RemoveHandler Main.mainForm.OptionQuoteDaysToExpiryTimerTick, AddressOf Timer_Tick
                MyBase.RemoveEventHandlers()
            End Sub

            ''' <summary>
            ''' Builds the full option quote: fetch the call and put ranges, merge them by strike,
            ''' sort the strikes, find the strike just below the bid/ask midpoint, mark a window of
            ''' rows around it as active, and append the chain and expiry to the base bid/offer
            ''' builder. companyPrice must not be Nothing, because its symbol is read before the
            ''' base class's null check.
            ''' </summary>
            Protected Overrides Function ToQuoteBuilder(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices) As Models.QuoteFactory.Builder
                SyncLock mMonitorLock
                    Dim today As Date = Now
                    Dim items As New List(Of Models.OptionChainItem)

                    Dim optionViewModel = CType(ViewModel, PTPresentation.ViewModels.OptionQuoteViewModel)
                    Dim instrument = CType(optionViewModel.QuoteRequest.Instrument, Models.IOption)
                    Dim instrumentId = optionViewModel.QuoteRequest.Instrument.ID
                    ' Decimal places are looked up by the price's symbol and passed to every chain
                    ' item for formatting.
                    Dim decimalPlaces As Integer = Models.Application.ApplicationModel.GetSymbolDecimalPlaces(companyPrice.Prices.Symbol)

                    Dim priceCalls As FxBPricesInterfaces.IOptionQuoteRange
                    Dim pricePuts As FxBPricesInterfaces.IOptionQuoteRange

                    ' Get option for this expiration tenor
                    priceCalls = PricesDataProvider.CurrentOptionQuoteRange(FxBPricesInterfaces.fxbOptionType.FxbotSWAP, instrument.TenorValue, companyPrice)
                    ' The call side is requested with the FxbotSWAP option type and the put side
                    ' with FxbotPUT, both for the instrument's tenor and the same company price.
                    pricePuts = PricesDataProvider.CurrentOptionQuoteRange(FxBPricesInterfaces.fxbOptionType.FxbotPUT, instrument.TenorValue, companyPrice)


                    ' The ranges are indexed from 1, as the loops below also show. The first call
                    ' quote is kept for UpdateDaysToExpiry.
                    Me.optionQuote = priceCalls.Item(1)

                    ' Create list with count = number of available strikes
                    Dim sortedStrikes As New Dictionary(Of Double, PricePairPair)

                    ' Adds one entry per distinct call strike. A strike repeated later in the call
                    ' range is skipped by ContainsKey, so the first call quote at a strike is the
                    ' one kept.
                    For index = 1 To priceCalls.Count
                        Dim optionQuote1 As FxBPricesInterfaces.IOptionQuote = priceCalls.Item(index)

                        If Not sortedStrikes.ContainsKey(optionQuote1.StrikePrice) Then
                            Dim pricePair As New PricePairPair
                            pricePair.CallQuote = optionQuote1
                            Try
                                sortedStrikes.Add(optionQuote1.StrikePrice, pricePair)
                            Catch ex As Exception
                                Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg(ex)
                            End Try
                        End If
                    Next

                    'add the puts... 
                    Dim count As Integer = 0
                    ' Merges puts into the strike map. A put at an existing strike is attached to
                    ' that pair, replacing any earlier put there, and a put at a new strike
                    ' creates a pair with no call. For example, calls at 1.1 and 1.2 with puts at
                    ' 1.2 and 1.3 give three pairs: 1.1 call only, 1.2 both, 1.3 put only.
                    For index = 1 To pricePuts.Count
                        Dim putOptionQuote As FxBPricesInterfaces.IOptionQuote = pricePuts.Item(index)
                        If sortedStrikes.ContainsKey(pricePuts.Item(index).StrikePrice) Then
                            If sortedStrikes.ContainsKey(putOptionQuote.StrikePrice) Then
                                Try
                                    If sortedStrikes.Item(putOptionQuote.StrikePrice) IsNot Nothing Then
                                        sortedStrikes.Item(putOptionQuote.StrikePrice).PutQuote = putOptionQuote
                                    End If

                                Catch ex As Exception
                                    Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg(ex)
                                End Try
                            End If
                        Else

                            Dim pricePair As New PricePairPair
                            pricePair.PutQuote = putOptionQuote

                            Try
                                sortedStrikes.Add(putOptionQuote.StrikePrice, pricePair)
                            Catch ex As Exception
                                Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg(ex)
                            End Try
                        End If
                    Next

                    ' Dictionary order is not sorted, so the keys are copied and sorted ascending
                    ' as Doubles to give the chain's row order.
                    Dim sortedArray = sortedStrikes.Keys.ToList()
                    sortedArray.Sort()

                    count = 0
                    Dim indexAtOrBelowCenter As Integer = 0
                    ' Finds the index just before the first strike at or above the bid/ask
                    ' midpoint. With strikes 1.1, 1.2, 1.3, 1.4, bid 1.24 and ask 1.26, the
                    ' midpoint is 1.25, the first strike at or above it is 1.3 at index 2, and the
                    ' result is 1 (strike 1.2). If the first strike already qualifies the result
                    ' is -1, and if none qualifies it stays 0.
                    Dim midPointStrike = (companyPrice.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.fxbspvtAsk) + companyPrice.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.fxbspvtBid)) / 2.0
                    For Each strike In sortedArray
                        If (strike >= midPointStrike) Then
                            indexAtOrBelowCenter = count - 1
                            Exit For
                        End If
                        count += 1
                    Next
                    count = 0

                    'us the array of availabe strikes to draw the option quote
                    Dim startIndexToDisplay As Integer = Math.Max(0, indexAtOrBelowCenter + optionViewModel.RowOffset)
                    ' The window starts at the centre index plus the view's RowOffset, floored at
                    ' 0, and covers VisibleRows rows, capped by the put range's count. With a
                    ' centre of 1, a RowOffset of -1, 3 visible rows and 4 puts, start is 0 and
                    ' end is min(3, 2) = 2, so rows 0 to 2 are active.
                    Dim endIndexToDisplay As Integer = Math.Min(pricePuts.Count - 1, startIndexToDisplay + optionViewModel.VisibleRows - 1)
                    Dim pricePairsCount As Integer = 0
                    For Each strike In sortedArray
                        Dim currentStrikeValue As Double = strike

                        'Determine if this option is "active".
                        Dim fIsActive As Boolean = False
                        ' Active rows are those whose position lies within the window, both ends
                        ' included.
                        If count >= startIndexToDisplay And count <= endIndexToDisplay Then
                            fIsActive = True
                            pricePairsCount += 1
                        Else
                            fIsActive = False
                        End If

                        ' Every strike produces a chain item, active or not. A side missing at
                        ' that strike is passed as Nothing, and PriceInVol is passed to each item.
                        Dim item = New Models.OptionChainItem(currentStrikeValue, _
                                                              sortedStrikes(currentStrikeValue).CallQuote, _
                                                              sortedStrikes(currentStrikeValue).PutQuote, decimalPlaces, fIsActive, Main.ptApplication.PriceInVol)
                        items.Add(item)
                        count += 1
                    Next
                    Dim dtExpiry As Date = instrument.ExpiryDate
                    ' The base builder supplies the bid and offer ticks; the chain and an expiry
                    ' built from the instrument's expiry date and tenor are then added to it.
                    Return MyBase.ToQuoteBuilder(companyPrice).OptionChain(items).ExpiryTimeBuilder(Convert.ToDateTime(dtExpiry), instrument.TenorValue)
                End SyncLock
            End Function

            ''' <summary>
            ''' Rebuilds the quote when application settings change for this view's symbol, but only
            ''' for CFDOption and FXOption instruments. Unlike OnUpdatePrices it does not check the
            ''' host form's visibility, so hidden option views are refreshed as well.
            ''' </summary>
            Private Sub OnUpdateSettings(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices)
                SyncLock mMonitorLock
                    Dim quoteRequest = ViewModel.QuoteRequest
                    If (quoteRequest.Instrument.ID = companyPrice.Prices.Symbol) Then
                        Select Case quoteRequest.Instrument.InstrumentType
                            Case Models.InstrumentType.CFDOption
                                UpdateQuote(companyPrice, quoteRequest)
                            Case Models.InstrumentType.FXOption
                                UpdateQuote(companyPrice, quoteRequest)
                        End Select
                    End If
                End SyncLock
            End Sub

            ''' <summary>
            ''' On a configuration change, looks up the current prices for this view's instrument
            ''' and rebuilds through OnUpdateSettings. When no prices are available, nothing
            ''' happens.
            ''' </summary>
            Private Sub OnConfigurationUpdate()
                Dim quoteCurrency As String = ShortName(ViewModel)
                Dim currentPrices As FxBPricesInterfaces.ICompanyPrices = Models.Application.ApplicationModel.FxbRemoteCurrent.CompanyPrices(quoteCurrency)
                If currentPrices Is Nothing Then Exit Sub
                OnUpdateSettings(currentPrices)
            End Sub

        End Class

        ''' <summary>
        ''' Lot size visitor for the instrument kinds. CFD, FX and option instruments all resolve
        ''' the same way: the lot size is read from the SAM settings of the company prices found
        ''' under the instrument's own ID and converted to UInt32. Convert.ToUInt32 rounds a
        ''' fractional value to the nearest integer and raises OverflowException for a negative one.
        ''' </summary>
        Public Class LotSizerAdapter
            Inherits Models.LotSizer
            Private Function GetLotSize(ByVal instrument As Models.Instrument) As UInt32
                Return Convert.ToUInt32(Models.Application.ApplicationModel.FxbRemoteCurrent.CompanyPrices(instrument.ID).Settings.GetSAMData(FxBPricesInterfaces.SAMDataValues.fxbsamLotSize))
            End Function


            Public Overrides Function visit(ByVal visitee As Models.CFD) As UInt32
                Return GetLotSize(visitee)
            End Function

            Public Overrides Function visit(ByVal visitee As Models.FX) As UInt32
                Return GetLotSize(visitee)
            End Function

            Public Overrides Function visit(Of U As Models.Underlying)(ByVal visitee As Models.Option(Of U)) As UInt32
                Return GetLotSize(visitee)
            End Function
        End Class

        ''' <summary>
        ''' Shared instrument registry builder. Its shared constructor runs on the first access to
        ''' any shared member of the class. It fills Models.Instrument.CashInstrumentList from the
        ''' company symbol collection and, for users whose traderType is not 1, loads options once
        ''' symbols are loaded. It also subscribes to price updates, the expiry timer and
        ''' price-initialization progress. All list work is serialized on
        ''' Models.Instrument.SyncRoot.
        ''' </summary>
        Public Class InstrumentAdapter
            ''' <summary>
            ''' Option instruments not yet available. OnUpdatePrices removes each one once a price
            ''' update shows its option is supported, and announces it through InstrumentListUpdate.
            ''' </summary>
            Private Shared mPendingOptionInstrumentList As New List(Of Models.Instrument)
            Shared Sub New()
                Dim symbolCollection As FxBPricesInterfaces.ISymbolCollection = Models.Application.ApplicationModel.SymbolsCompany
                ' bSymbolsLoaded is set when no price subscriptions are pending at this point.
                ' Otherwise options are loaded later by the progress handler.
                If (Main.ptApplication.PendingSubscribeCount() = 0) Then
                    bSymbolsLoaded = True
                End If

                ' The symbol collection is indexed from 1. Every symbol that converts to an FX or
                ' CFD instrument is added as available, and other asset types are skipped.
                For i As Integer = 1 To symbolCollection.Count()
                    Dim instrument As Models.Instrument = ToInstrument(symbolCollection(i))
                    If instrument IsNot Nothing Then
                        instrument.IsAvailable = True
                        Models.Instrument.CashInstrumentList.Add(instrument)
                    End If
                Next
                If (Base.PTUser.currentUser.traderType <> 1) Then 'Notrading
                    If bSymbolsLoaded Then
                        LoadOptions()
                    End If
                    AddHandler Main.ptApplication.OnApplicationUpdatePrice, AddressOf OnUpdatePrices
                    AddHandler Main.mainForm.OptionQuoteDaysToExpiryTimerTick, AddressOf Timer_Tick
                    AddHandler Main.ptApplication.OnPriceInitializationProgress, AddressOf Application_OnPriceInitializationProgress
                End If
            End Sub

            ''' <summary>
            ''' Raised once for each option that becomes available during a price update, with the
            ''' application object as sender, while the instrument lock is held.
            ''' </summary>
            Public Shared Event InstrumentListUpdate As EventHandler

            ''' <summary>
            ''' Appends the options of every cash instrument that has an expiry list, and moves the
            ''' unavailable ones into the pending list. It then refreshes each option's description
            ''' from its expiry settings. It appends without clearing OptionInstrumentList;
            ''' UpdateLanguage clears the list before calling it.
            ''' </summary>
            Private Shared Sub LoadOptions()
                SyncLock Models.Instrument.SyncRoot

                    For Each item As Models.Instrument In Models.Instrument.CashInstrumentList
                        If (Main.ptApplication.expiryList(item.ID) IsNot Nothing) Then
                            Dim options As List(Of Models.Instrument) = GetOptions(item).ToList()
                            If (options IsNot Nothing) Then
                                Models.Instrument.OptionInstrumentList.AddRange(options.ToArray())
                            End If
                        End If
                    Next
                    For Each opt As Models.Instrument In Models.Instrument.OptionInstrumentList
                        If Not opt.IsAvailable Then
                            mPendingOptionInstrumentList.Add(opt)
                        End If
                    Next
                    Dim fxbOptionPricePair As FxBPricesInterfaces.ICompanyPrices = Nothing
                    Dim fxbOptionPricePairAny As FxBPricesInterfaces.ICompanyPrices = Nothing
                    ' Takes the company prices of the first option that has any, as a fallback for
                    ' options whose own prices are missing.
                    For Each instrument As Models.Instrument In Models.Instrument.OptionInstrumentList
                        fxbOptionPricePair = Models.Application.ApplicationModel.FxbRemoteCurrent.CompanyPrices(instrument.ID)
                        If (fxbOptionPricePair IsNot Nothing) Then
                            fxbOptionPricePairAny = fxbOptionPricePair
                            Exit For
                        End If
                    Next
                    For Each opt As Models.Instrument In Models.Instrument.OptionInstrumentList
                        ' Consecutive options with the same ID (compared case-insensitively) reuse
                        ' the previous lookup, and any other option triggers a new CompanyPrices
                        ' call.
                        If ((fxbOptionPricePair Is Nothing) OrElse (Not fxbOptionPricePair.Prices.Symbol.Equals(opt.ID, StringComparison.InvariantCultureIgnoreCase))) Then
                            fxbOptionPricePair = Models.Application.ApplicationModel.FxbRemoteCurrent.CompanyPrices(opt.ID)
                        End If
                        ' Without its own prices, an option's expiry is updated from the fallback
                        ' prices. If no option had prices at all, the expiry is left as it is.
                        If (fxbOptionPricePair Is Nothing) Then
                            If (fxbOptionPricePairAny IsNot Nothing) Then
                                UpdateExpiryDate(opt, fxbOptionPricePairAny)
                            End If
                        Else
                            UpdateExpiryDate(opt, fxbOptionPricePair)
                        End If
                    Next
                End SyncLock
            End Sub

            ''' <summary>
            ''' Only a progress value of exactly 99 triggers work. It marks symbols as loaded and
            ''' loads options, logging any failure instead of letting it escape into the progress
            ''' reporting code.
            ''' </summary>
            Private Shared Sub Application_OnPriceInitializationProgress(ByVal ptStrCaption As String, ByVal progressIncrement As Integer)
                If progressIncrement = 99 Then
                    Try
                        bSymbolsLoaded = True
                        LoadOptions()
                    Catch oException As Exception
                        Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg(oException)
                    End Try
                End If
            End Sub

            ''' <summary>
            ''' For a price update, checks every pending option whose ID matches the symbol
            ''' case-insensitively. FX and CFD options take their availability from the option quote
            ''' row for their tenor, and other types are skipped. Newly available options are
            ''' announced and removed from the pending list after the loop. Finally, every option
            ''' whose ID matches the symbol exactly (case-sensitively) has its expiry description
            ''' refreshed.
            ''' </summary>
            Private Shared Sub OnUpdatePrices(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices)
                If companyPrice IsNot Nothing Then
                    SyncLock Models.Instrument.SyncRoot
                        Dim instrumentCollection As New List(Of Models.Instrument)
                        Dim serverTime As DateTime = Main.ptApplication.GetServerTime()

                        For Each instrument As Models.Instrument In mPendingOptionInstrumentList
                            If Not instrument.IsAvailable Then
                                If instrument.ID.Equals(companyPrice.Prices.Symbol, StringComparison.InvariantCultureIgnoreCase) Then
                                    Dim row As New ProTrader.Base.PTOptionQuoteRow(Main.ptApplication)
                                    ' A Return here leaves the method; leaving a SyncLock block
                                    ' this way still releases the lock.
                                    If (row Is Nothing) Then Return
                                    If instrument.InstrumentType = Models.InstrumentType.FXOption Then
                                        Dim opt As Models.Option(Of Models.FX) = CType(instrument, Models.Option(Of Models.FX))
                                        If (opt Is Nothing) Then Return
                                        row = PricesDataProvider.CurrentPTOptionQuoteRow(opt.TenorValue, companyPrice)
                                    ElseIf instrument.InstrumentType = Models.InstrumentType.CFDOption Then
                                        Dim opt As Models.Option(Of Models.CFD) = CType(instrument, Models.Option(Of Models.CFD))
                                        If (opt Is Nothing) Then Return
                                        row = PricesDataProvider.CurrentPTOptionQuoteRow(opt.TenorValue, companyPrice)
                                    Else
                                        Continue For
                                    End If
                                    ' Availability follows the row's IsOptionSupported flag, so an
                                    ' option stays pending until a price update reports it as
                                    ' supported.
                                    instrument.IsAvailable = row.IsOptionSupported
                                    If instrument.IsAvailable Then
                                        instrumentCollection.Add(instrument)
                                        RaiseEvent InstrumentListUpdate(Main.ptApplication, New EventArgs)
                                    End If
                                End If
                            End If
                        Next
                        ' Removal happens after the For Each over the pending list, because
                        ' changing a List while enumerating it raises InvalidOperationException.
                        For Each instrument As Models.Instrument In instrumentCollection
                            mPendingOptionInstrumentList.Remove(instrument)
                        Next
                        instrumentCollection.Clear()

                        Dim symbol As String = companyPrice.Prices.Symbol
                        For Each opt As Models.Instrument In Models.Instrument.OptionInstrumentList
                            If opt.ID.Equals(symbol) Then
                                UpdateExpiryDate(opt, companyPrice)
                            End If
                        Next
                    End SyncLock
                End If
            End Sub

            ''' <summary>
            ''' Refreshes the expiry description of every option that currently has company prices.
            ''' It uses the same reuse-the-last-lookup pattern as LoadOptions, and holds the
            ''' instrument lock for the whole pass.
            ''' </summary>
            Private Shared Sub Timer_Tick(sender As Object, e As EventArgs)
                Dim companyPrice As FxBPricesInterfaces.ICompanyPrices = Nothing
                SyncLock Models.Instrument.SyncRoot
                    For Each opt As Models.Instrument In Models.Instrument.OptionInstrumentList
                        If ((companyPrice Is Nothing) OrElse Not companyPrice.Prices.Symbol.Equals(opt.ID, StringComparison.InvariantCultureIgnoreCase)) Then
                            companyPrice = Models.Application.ApplicationModel.FxbRemoteCurrent.CompanyPrices(opt.ID)
                        End If
                        If (companyPrice IsNot Nothing) Then
                            UpdateExpiryDate(opt, companyPrice)
                        End If
                    Next
                End SyncLock
            End Sub

            ''' <summary>
            ''' Does nothing without an option or prices. It reads the expiration date for the
            ''' option's tenor at the bridge server's current time. When that date is later than the
            ''' option's stored ExpiryDate, the description becomes the date formatted with the
            ''' localized option-sheet pattern. ExpiryDate itself is not changed, so later calls
            ''' still compare against the original date.
            ''' </summary>
            Private Shared Sub UpdateExpiryDate(opt As Models.Instrument, companyPrice As FxBPricesInterfaces.ICompanyPrices)


                If opt Is Nothing OrElse companyPrice Is Nothing Then Return

                Dim expirDate = companyPrice.Settings.PricesSettings(CType(opt, Models.IOption).TenorValue, Main.ptApplication.bridgeTrader.ServerDateTime).ExpirationDate

                If expirDate > (CType(opt, Models.IOption).ExpiryDate) Then
                    opt.Description = DateTimeToStr(expirDate, Main.Strings.GetValue("other.format.option.sheet.date.pattern"))
                End If
                ' Both conditions are evaluated because And does not short-circuit. Contains is
                ' case-sensitive, so only an upper-case F together with any digit triggers the
                ' reformatting.
                If (((opt.Description.Contains("F")) And (System.Text.RegularExpressions.Regex.Match(opt.Description, "\d").Success))) Then
                    'make sure the Day TN is properly formated =>tenor is converted to day in mtradersymbol this causes "2day 6d" format
                    opt.Description = DateTimeToStr(expirDate, Main.Strings.GetValue("other.format.option.sheet.date.pattern"))
                End If
            End Sub

            ''' <summary>
            ''' Rebuilds the option list so option instruments are recreated under the current
            ''' language, then runs one timer pass at once so expiry descriptions are reformatted
            ''' without waiting for the next tick. The lock is released before Timer_Tick, which
            ''' takes it again itself.
            ''' </summary>
            Public Shared Sub UpdateLanguage(ByVal mainForm As PTFormMain)
                SyncLock Models.Instrument.SyncRoot
                    Models.Instrument.OptionInstrumentList.Clear()
                    LoadOptions()
                End SyncLock
                Timer_Tick(mainForm, New EventArgs)
            End Sub

            ''' <summary>
            ''' Converts a price-feed symbol into a model instrument from its ID, long name,
            ''' description, decimal places, pip size and asset type. FX and CFD symbols produce
            ''' Models.FX or Models.CFD, and any other type produces Nothing, which the shared
            ''' constructor skips.
            ''' </summary>
            Private Shared Function ToInstrument(ByVal item As FxBPricesInterfaces.ISymbol) As Models.Instrument
                Dim id As String = item.Symbol
                Dim name As String = item.SymbolLongName
                Dim description As String = item.SymbolDescription
                Dim decimalPlaces As Integer = item.DecimalPlaces
                ' The pip size is read through the concrete FxBPrices.CSymbol type, so the symbol
                ' object must be of that class or the cast raises InvalidCastException.
                Dim pipSize As Double = CType(item, FxBPrices.CSymbol).GetPipSize(True)
                Dim instrumentType As Models.InstrumentType = ToInstrumentType(item.AssetType)

                Dim instrument As Models.Instrument = Nothing

                Select Case instrumentType
                    Case Models.InstrumentType.FX
                        ' Decimal places are converted to UInt32, which raises OverflowException
                        ' for a negative count.
                        instrument = New Models.FX(id, name, description, Convert.ToUInt32(decimalPlaces), pipSize)
                    Case Models.InstrumentType.CFD
                        instrument = New Models.CFD(id, name, description, Convert.ToUInt32(decimalPlaces), pipSize)
                    Case Else
                        ' Not Valid Instrument Type
                        Return Nothing
                End Select
                Return instrument
            End Function

            ''' <summary>
            ''' Builds one option instrument per expiry in the application's expiry list for this
            ''' instrument. It returns Nothing when there is no expiry list and an empty list when
            ''' the list is empty. With current prices, only tenors whose quote row reports support
            ''' are added, marked available. Without prices, every tenor is added as unavailable and
            ''' ends up pending.
            ''' </summary>
            Private Shared Function GetOptions(ByVal instrument As Models.Instrument) As IList(Of Models.Instrument)
                Dim instruments As IList(Of Models.Instrument) = New List(Of Models.Instrument)()
                Dim row As New Base.PTOptionQuoteRow(Main.ptApplication)
                Dim companyPrices = Main.ptApplication.GetCurrentPrice(instrument.ID)
                If (row Is Nothing) Then
                    Return instruments
                End If
                Dim serverTime As DateTime = Main.ptApplication.GetServerTime()
                Dim expirys = Main.ptApplication.expiryList(instrument.ID)

                If (expirys Is Nothing) Then Return Nothing
                If Not expirys.Any() Then Return instruments

                Dim dtOptionExpiration = expirys(0).valueObject.expiryDate
                For Each pair As Models.PTListItem(Of Models.Application.ExpiryDisplay) In expirys
                    Dim expiry As Models.Application.ExpiryDisplay = pair.valueObject
                    If (companyPrices IsNot Nothing) Then
                        ' The row is fetched again for each tenor, so support is judged per
                        ' expiry. For example, with two expiries where only the second is
                        ' supported, one option results.
                        row = PricesDataProvider.CurrentPTOptionQuoteRow(expiry.tenor, companyPrices)
                        Try


                            ' A failure while building a single option skips only that expiry; the
                            ' loop continues with the next one.
                            If row.IsOptionSupported Then
                                If (TypeOf instrument Is Models.FX) Then
                                    Dim opt As Models.Option(Of Models.FX) = _
                                           Models.OptionBuilder.ToBuilder(expiry.tenor, expiry.shortTitle, expiry.expiryDate).Build(CType(instrument, Models.FX))

                                    opt.IsAvailable = True
                                    instruments.Add(opt)
                                ElseIf (TypeOf instrument Is Models.CFD) Then
                                    Dim opt As Models.Option(Of Models.CFD) = _
                                          Models.OptionBuilder.ToBuilder(expiry.tenor, expiry.shortTitle, expiry.expiryDate).Build(CType(instrument, Models.CFD))

                                    opt.IsAvailable = True
                                    instruments.Add(opt)
                                End If
                            End If
                        Catch ex As Exception
                            Dim hi As String = ex.Message
                        End Try
                    Else
                        ' With no current prices, support cannot be checked, so each expiry's
                        ' option is added unavailable. OnUpdatePrices later enables it when a
                        ' matching price update reports support.
                        If (TypeOf instrument Is Models.FX) Then
                            Dim opt As Models.Option(Of Models.FX) = _
                                Models.OptionBuilder.ToBuilder(expiry.tenor, expiry.shortTitle, expiry.expiryDate).Build(CType(instrument, Models.FX))

                            opt.IsAvailable = False
                            instruments.Add(opt)
                        ElseIf (TypeOf instrument Is Models.CFD) Then
                            Dim opt As Models.Option(Of Models.CFD) = _
                                 Models.OptionBuilder.ToBuilder(expiry.tenor, expiry.shortTitle, expiry.expiryDate).Build(CType(instrument, Models.CFD))

                            opt.IsAvailable = False
                            instruments.Add(opt)
                        End If
                    End If
                Next
                Return instruments
            End Function

            ''' <summary>
            ''' Maps feed asset types to instrument types: FX to FX and CFD_Generic to CFD. Every
            ''' other asset type yields -1.
            ''' </summary>
            Public Shared Function ToInstrumentType(ByVal assetType As FxBPricesInterfaces.AssetTypes) As Models.InstrumentType
                Select Case assetType
                    Case FxBPricesInterfaces.AssetTypes.FX
                        Return Models.InstrumentType.FX
                    Case FxBPricesInterfaces.AssetTypes.CFD_Generic
                        Return Models.InstrumentType.CFD
                    Case Else
                        ' -1 converts implicitly to InstrumentType. ToInstrument matches only FX
                        ' and CFD, so such symbols reach its Case Else and are skipped.
                        Return -1
                End Select
            End Function
        End Class

        ''' <summary>
        ''' Used by QuoteAdapter when building confirmations for silently executed orders.
        ''' </summary>
        Public Class PTActivitySuccessEnumToResponseCodeConverter
            ' Maps the activitysuccessenum to the expected responsecode.
            Public Function Convert(ByVal input As ProTrader.Base.PTOrder.PTActivitySuccessEnum) As Models.ResponseReason
                ' The conversion is numeric: the input's underlying value is returned as a
                ' ResponseReason, so a success code with value N becomes the ResponseReason with
                ' value N.
                Return input
            End Function
        End Class

        ''' <summary>
        ''' Holds the call and put quotes found at one strike while the option chain is merged.
        ''' Either side may be Nothing when the strike appears in only one range, and
        ''' OptionChainItem receives it as such.
        ''' </summary>
        Public Class PricePairPair
            Public CallQuote As FxBPricesInterfaces.IOptionQuote
            Public PutQuote As FxBPricesInterfaces.IOptionQuote
            Public Strike As Double
        End Class

    End Module
End Namespace
