' Builds and runs a preferences dialog that edits the current workspace's visual styles, such as
' window, grid, quote, price-change, margin, order-ticket, tab, deal-feed, alert and chat fonts
' and colors. Each Create* routine builds one PTPreferencePanel of PTPreferenceItem entries, seeds
' them from the workspace styles, takes defaults from a freshly Reset style object, wires one
' OnSave handler per item and hangs the panel's node under the shared styles root node. Selecting
' a node in the tree flushes the previous panel's edits and builds the new panel's controls in
' PanelRight. Apply, OK and Reload go through UpdatePreferences, which calls Save on every panel
' so that each OnSave handler copies its item's value into mWorkspace.styles, then pushes the
' styles to the workspace and to this form. Panel OnChanged events and the mSelectionInProgress
' flag together decide when the Apply button becomes enabled.
Imports System.IO

Imports ProTrader.Base
Imports ProTrader.workspace
Imports ProTrader.config
Imports Models
Imports ProTrader.Strings
Imports ProTrader.PTStrings.language.strings
Imports ProTrader.Forms

Namespace Forms
''' <summary>
''' Preferences window that turns workspace style objects into editable panels and writes the edits
''' back when the user applies them; it inherits the docking and loading behavior of PTForm.
''' </summary>
Public Class PTFormPreferences
    Inherits PTForm

#Region "Controls - Language"

#End Region

#Region " Members "

    ''' <summary>
    ''' Every panel built by the Create* routines, kept in build order; SetPanelText and
    ''' UpdatePreferences walk this list, so a panel missing from it is never re-texted or saved.
    ''' </summary>
    Private mPanels As ArrayList = New ArrayList
    ''' <summary>
    ''' Captured once from Main.Main.workspace when the form's fields are initialized, which happens
    ''' before the constructor body runs. All style reads and OnSave writes go through this
    ''' reference.
    ''' </summary>
    Private mWorkspace As workspace.PTWorkspace = Main.Main.workspace
    ''' <summary>
    ''' The panel whose controls are currently shown in PanelRight, or Nothing. Its pending control
    ''' edits are pulled into its items by UpdateValues before another node is shown and before
    ''' saving.
    ''' </summary>
    Private mSelectedPanel As PTPreferencePanel
    ''' <summary>
    ''' True only while TreeView_AfterSelect is swapping panels; Panel_OnChanged ignores changes
    ''' raised during that window so that building controls does not enable Apply.
    ''' </summary>
    Private mSelectionInProgress As Boolean
    ''' <summary>
    ''' One player instance shared by the play and stop buttons of both audio panels, so a stop
    ''' button on either panel acts on whatever this instance is playing.
    ''' </summary>
    Private mWaveFile As PTWaveFile = New PTWaveFile()
    ''' <summary>
    ''' Kept so that the look-and-feel check box handler can reach this item's select and default
    ''' buttons after the panel is built; the same holds for the button back color item below.
    ''' </summary>
    Private mBackColorItem As PTPreferenceItem
    Private mButtonBackColorItem As PTPreferenceItem
    ''' <summary>
    ''' Staging value for the flash mode radio buttons. It starts at Background but
    ''' CreatePriceChangeStyle overwrites it with the workspace value; it reaches the workspace only
    ''' when PriceChange_FlashMode_OnSave runs during a save.
    ''' </summary>
    Private mTempPriceChangeFlashMode As PTPriceChangeStyle.FlashModes = PTPriceChangeStyle.FlashModes.Background

#End Region

#Region " Construction "

    ''' <summary>
    ''' Lets the base form set itself up with the two flags before InitializeComponent creates the
    ''' designer controls this class uses.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)
        InitializeComponent()
        ' The subscription keeps UpdateLanguage called whenever the workspace raises
        ' OnLanguageUpdate; when no workspace exists at construction, no subscription is made and
        ' text is set only by OnLoadCore.
        If mWorkspace IsNot Nothing Then
            AddHandler mWorkspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If
    End Sub

#End Region

#Region "Language"

    ''' <summary>
    ''' Fills the language combo with a single entry whose value is the code "en" and whose text is
    ''' looked up from the string table.
    ''' </summary>
    Private Sub Language_OnInitializeCombo(ByRef combo As ComboBox)
        Dim items As New List(Of PTListItem(Of String))

        ' The first argument is the stored value written back by Language_OnSave; the second is
        ' only the display text.
        items.Add(New PTListItem(Of String)("en", mStrings.GetValue("title.english")))

        PTListItem(Of String).SetControl(combo, items, -1)
    End Sub

    ''' <summary>
    ''' Writes to the application config rather than to mWorkspace, so this setting is not part of
    ''' the workspace styles.
    ''' </summary>
    Private Sub Language_OnSave(ByRef sender As PTPreferenceItem)
        Main.Main.config.parameters.language = CStr(sender.value)
    End Sub

    ''' <summary>
    ''' Builds a one-item language panel and adds its node directly at the tree root instead of
    ''' under the styles node used by the other panels.
    ''' </summary>
    Private Sub CreateLanguagePanel()
        Dim panel As PTPreferencePanel = New PTPreferencePanel(PanelRight, ToolTip)
        Dim item As PTPreferenceItem

        item = panel.AddNewItem("lbl.language")
        mPanels.Add(panel)
        AddHandler panel.OnChanged, AddressOf Panel_OnChanged

        ' The default matches the only code the combo offers, so the default button always
        ' resolves to an entry in the list.
        item.defaultValue = "en"
        item.isCombo = True
        item.value = Main.Main.config.parameters.language

        AddHandler item.OnInitializeCombo, AddressOf Language_OnInitializeCombo
        AddHandler item.OnSave, AddressOf Language_OnSave
        ' Nodes.Add returns the new node, and its Tag is set to the panel so TreeView_AfterSelect
        ' can find the panel to show.
        TreeView.Nodes.Add(item.Text).Tag = panel
    End Sub

#End Region

#Region "Window Style"

    ''' <summary>
    ''' Builds the window style panel: font, back color with a look-and-feel check box, button back
    ''' color, and the maximize, minimize and tool border flags.
    ''' </summary>
    Private Sub CreateWindowStylePanel()
        Dim panel As PTPreferencePanel = New PTPreferencePanel(PanelRight, ToolTip)
        Dim defaultStyle As PTWindowStyle
        Dim item As PTPreferenceItem
        Dim windowStyleCheckBoxControl As CheckBox

        '
        'create panel
        mPanels.Add(panel)
        AddHandler panel.OnChanged, AddressOf Panel_OnChanged
        '
        'set default style
        defaultStyle = New PTWindowStyle
        ' A new style object reset to its built-in values supplies every defaultValue below, so an
        ' item's default button restores the built-in setting rather than the setting loaded from
        ' the workspace.
        defaultStyle.Reset()

        '
        'Add font
        item = panel.AddNewItem("lbl.font")
        ' Font items keep the Font in value and its color separately in foreColor, because the
        ' style object stores the color on its font entry; the OnSave handler writes both parts
        ' back.
        item.value = mWorkspace.styles.window.font.ToFont
        item.defaultValue = defaultStyle.font.ToFont
        item.foreColor = mWorkspace.styles.window.font.foreColor.ToColor
        item.defaultForeColor = defaultStyle.font.foreColor.ToColor
        item.isEnabled = True
        AddHandler item.OnSave, AddressOf WindowStyle_Font_OnSave
        '
        'Add backColor
        item = panel.AddNewItem("lbl.backcolor")
        ' Color items hold a System.Drawing.Color in value; the matching OnSave handler casts it
        ' back with CType, so a value of another type would throw during save.
        item.value = mWorkspace.styles.window.backColor.ToColor
        item.defaultValue = defaultStyle.backColor.ToColor
        item.setEnabled = True
        ' While the workspace uses look-and-feel, the back color item starts disabled; the check
        ' box handler below toggles its buttons afterwards.
        item.isEnabled = Not mWorkspace.styles.window.useLookAndFeel
        mBackColorItem = item
        AddHandler item.OnSave, AddressOf WindowStyle_BackColor_OnSave
        ' The check box is placed on the back color item through extraControls; its Tag holds a
        ' string key rather than text.
        windowStyleCheckBoxControl = New CheckBox
        item.extraControls.Add(windowStyleCheckBoxControl)
        windowStyleCheckBoxControl.Tag = "lbl.win.style.use.look.and.feel"
        windowStyleCheckBoxControl.Checked = mWorkspace.styles.window.useLookAndFeel
        ' Sizes the check box from the measured size of its current text in its own font, with the
        ' height doubled; the Using block disposes the Graphics object created for the
        ' measurement.
        Using g As System.Drawing.Graphics = windowStyleCheckBoxControl.CreateGraphics()
            windowStyleCheckBoxControl.Width = CInt(g.MeasureString(windowStyleCheckBoxControl.Text, windowStyleCheckBoxControl.Font).Width)
            windowStyleCheckBoxControl.Height = CInt(g.MeasureString(windowStyleCheckBoxControl.Text, windowStyleCheckBoxControl.Font).Height) * 2
        End Using
        ' Click rather than a save handler drives this check box, so its effect is immediate (see
        ' WindowStyle_UseLookAndFeel_Click).
        AddHandler windowStyleCheckBoxControl.Click, AddressOf WindowStyle_UseLookAndFeel_Click
        '
        'Add button backColor
        item = panel.AddNewItem("lbl.btn.backcolor")
        item.value = mWorkspace.styles.window.buttonBackColor.ToColor
        item.defaultValue = defaultStyle.buttonBackColor.ToColor
        item.setEnabled = True
        item.isEnabled = Not mWorkspace.styles.window.useLookAndFeel
        ' Stored so the look-and-feel handler can enable or disable this item's buttons together
        ' with the window back color item's buttons.
        mButtonBackColorItem = item
        AddHandler item.OnSave, AddressOf WindowStyle_ButtonBackColor_OnSave
        '
        'Add maximize box
        item = panel.AddNewItem("lbl.win.style.maximize")
        ' The three window flags are boolean items; their defaults are literal values rather than
        ' values taken from defaultStyle.
        item.value = mWorkspace.styles.window.maximizeBox
        item.defaultValue = True
        item.isEnabled = True
        AddHandler item.OnSave, AddressOf WindowStyle_Maximize_OnSave
        '
        'Add minimize box
        item = panel.AddNewItem("lbl.win.style.minimize")
        item.value = mWorkspace.styles.window.minimizeBox
        item.defaultValue = True
        item.isEnabled = True
        AddHandler item.OnSave, AddressOf WindowStyle_Minimize_OnSave
        '
        'Add tool border
        item = panel.AddNewItem("lbl.win.style.toolborder")
        item.value = mWorkspace.styles.window.toolBorder
        item.defaultValue = False
        item.isEnabled = True
        AddHandler item.OnSave, AddressOf WindowStyle_ToolBorder_OnSave
        '
        'add panel node
        panel.AddNewNode(mStyles.Nodes, "title.style.window")
        '
    End Sub

    ''' <summary>
    ''' Called during a panel save; copies the chosen Font into the window style, then copies the
    ''' separately edited fore color into that font's color entry.
    ''' </summary>
    Sub WindowStyle_Font_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.font.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.window.font.foreColor.SetFrom(sender.foreColor)
    End Sub

    ''' <summary>
    ''' Casts the item's value back to Color and copies it into the style's color entry with SetFrom
    ''' instead of replacing the entry.
    ''' </summary>
    Sub WindowStyle_BackColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.backColor.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub WindowStyle_ButtonBackColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.buttonBackColor.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    ''' <summary>
    ''' CBool converts the boolean item value; the window style fields take plain values, so no
    ''' SetFrom is needed here.
    ''' </summary>
    Sub WindowStyle_Maximize_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.maximizeBox = CBool(sender.value)
    End Sub

    Sub WindowStyle_Minimize_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.minimizeBox = CBool(sender.value)
    End Sub

    Sub WindowStyle_ToolBorder_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.toolBorder = CBool(sender.value)
    End Sub

    Sub WindowStyle_UseLookAndFeel_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.window.useLookAndFeel = CBool(sender.value)
    End Sub

    ''' <summary>
    ''' Handles the look-and-feel check box click. Unlike the other settings, this one is written
    ''' into mWorkspace.styles.window at click time, not when the panel is saved. It then disables
    ''' the select and default buttons of both back color items while the box is checked and enables
    ''' them when it is unchecked, and it enables Apply directly without going through
    ''' Panel_OnChanged.
    ''' </summary>
    Private Sub WindowStyle_UseLookAndFeel_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' sender is typed Object, so .checked is resolved late-bound at run time against the
        ' CheckBox that raised the event.
        mWorkspace.styles.window.useLookAndFeel = CBool(sender.checked)
        mBackColorItem.selectButton.Enabled = Not (sender.checked)
        mBackColorItem.setDefaultButton.Enabled = Not (sender.checked)
        '
        mButtonBackColorItem.selectButton.Enabled = Not (sender.checked)
        mButtonBackColorItem.setDefaultButton.Enabled = Not (sender.checked)
        '
        ButtonApply.Enabled = True
    End Sub

#End Region

#Region "Chart Control"

    ''' <summary>
    ''' Builds the chat control panel with six font items (received, sent, date/time, dealer id,
    ''' client id and entered text), each with its own fore color and default taken from a reset
    ''' PTChatCntrlStyle.
    ''' </summary>
    Private Sub CreateChatControlStyle()
        Dim panel As PTPreferencePanel = New PTPreferencePanel(PanelRight, ToolTip)
        Dim defaultStyle As PTChatCntrlStyle
        Dim item As PTPreferenceItem
        '
        'create panel
        mPanels.Add(panel)
        AddHandler panel.OnChanged, AddressOf Panel_OnChanged
        '
        'set default style
        defaultStyle = New PTChatCntrlStyle
        ' Reset fills the new style object with built-in values so it can serve as the source of
        ' every default on this panel.
        defaultStyle.Reset()
        '
        'add receivedTextFont
        item = panel.AddNewItem("lbl.chart.cntrl.style.received.text.font")
        ' The current workspace font becomes the item's editable value; the reset style's font
        ' becomes what the default button restores.
        item.value = mWorkspace.styles.chartCntrl.receivedTextFont.ToFont
        item.defaultValue = defaultStyle.receivedTextFont.ToFont
        item.foreColor = mWorkspace.styles.chartCntrl.receivedTextFont.foreColor.ToColor
        item.defaultForeColor = defaultStyle.receivedTextFont.foreColor.ToColor
        AddHandler item.OnSave, AddressOf ChartControl_ReceivedTextFont_OnSave
        '
        'add sentTextFont
        item = panel.AddNewItem("lbl.chart.cntrl.style.sent.text.font")
        item.value = mWorkspace.styles.chartCntrl.sentTextFont.ToFont
        item.defaultValue = defaultStyle.sentTextFont.ToFont
        item.foreColor = mWorkspace.styles.chartCntrl.sentTextFont.foreColor.ToColor
        item.defaultForeColor = defaultStyle.sentTextFont.foreColor.ToColor
        AddHandler item.OnSave, AddressOf ChartControl_SentTextFont_OnSave
        '
        'add dateTimeFont
        item = panel.AddNewItem("lbl.chart.cntrl.style.date.time.font")
        item.value = mWorkspace.styles.chartCntrl.dateTimeFont.ToFont
        item.defaultValue = defaultStyle.dateTimeFont.ToFont
        item.foreColor = mWorkspace.styles.chartCntrl.dateTimeFont.foreColor.ToColor
        item.defaultForeColor = defaultStyle.dateTimeFont.foreColor.ToColor
        AddHandler item.OnSave, AddressOf ChartControl_DateTimeFont_OnSave
        '
        'add dealer id Font
        item = panel.AddNewItem("lbl.chart.cntrl.style.dealer.id.font")
        item.value = mWorkspace.styles.chartCntrl.dealerIdFont.ToFont
        item.defaultValue = defaultStyle.dealerIdFont.ToFont
        item.foreColor = mWorkspace.styles.chartCntrl.dealerIdFont.foreColor.ToColor
        item.defaultForeColor = defaultStyle.dealerIdFont.foreColor.ToColor
        AddHandler item.OnSave, AddressOf ChartControl_DealerIdFont_OnSave
        '
        'add client id
        item = panel.AddNewItem("lbl.chart.cntrl.style.client.id.font")
        item.value = mWorkspace.styles.chartCntrl.clientIdFont.ToFont
        item.defaultValue = defaultStyle.clientIdFont.ToFont
        item.foreColor = mWorkspace.styles.chartCntrl.clientIdFont.foreColor.ToColor
        item.defaultForeColor = defaultStyle.clientIdFont.foreColor.ToColor
        AddHandler item.OnSave, AddressOf ChartControl_ClientIdFont_OnSave
        '
        'add entered text font
        item = panel.AddNewItem("lbl.chart.cntrl.style.entered.text.font")
        item.value = mWorkspace.styles.chartCntrl.enteredTextFont.ToFont
        item.defaultValue = defaultStyle.enteredTextFont.ToFont
        item.foreColor = mWorkspace.styles.chartCntrl.enteredTextFont.foreColor.ToColor
        item.defaultForeColor = defaultStyle.enteredTextFont.foreColor.ToColor
        AddHandler item.OnSave, AddressOf ChartControl_EnteredTextFont_OnSave
        '
        'add panel node
        panel.AddNewNode(mStyles.Nodes, "title.chat.control")
        '
    End Sub

    ''' <summary>
    ''' Copies the received-text font first, then its fore color, into the workspace chat style; the
    ''' same two-step pattern repeats in the font handlers that follow.
    ''' </summary>
    Sub ChartControl_ReceivedTextFont_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.chartCntrl.receivedTextFont.SetFrom(CType(sender.value, Font))

        mWorkspace.styles.chartCntrl.receivedTextFont.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub ChartControl_SentTextFont_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.chartCntrl.sentTextFont.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.chartCntrl.sentTextFont.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub ChartControl_DateTimeFont_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.chartCntrl.dateTimeFont.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.chartCntrl.dateTimeFont.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub ChartControl_DealerIdFont_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.chartCntrl.dealerIdFont.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.chartCntrl.dealerIdFont.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub ChartControl_ClientIdFont_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.chartCntrl.clientIdFont.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.chartCntrl.clientIdFont.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub ChartControl_EnteredTextFont_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.chartCntrl.enteredTextFont.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.chartCntrl.enteredTextFont.foreColor.SetFrom(sender.foreColor)
    End Sub

#End Region

#Region "Cash Control"

    ''' <summary>
    ''' Builds the cash control panel: thirteen color items followed by six font items, each bound
    ''' to a field of the workspace's cashCntrl style and defaulted from a reset PTCashCntrlStyle.
    ''' </summary>
    Private Sub CreateCashControlStyle()
        Dim panel As PTPreferencePanel = New PTPreferencePanel(PanelRight, ToolTip)
        Dim defaultStyle As PTCashCntrlStyle
        Dim item As PTPreferenceItem
        '
        'create panel
        mPanels.Add(panel)
        AddHandler panel.OnChanged, AddressOf Panel_OnChanged
        '
        'set default style
        defaultStyle = New PTCashCntrlStyle
        defaultStyle.Reset()
        '
        'add backColorTitle
        item = panel.AddNewItem("lbl.cash.cntrl.style.backcolor.title")
        ' Color items set only value and defaultValue; the foreColor and defaultForeColor
        ' properties are set only on the font items further down.
        item.value = mWorkspace.styles.cashCntrl.backColorTitle.ToColor
        item.defaultValue = defaultStyle.backColorTitle.ToColor
        AddHandler item.OnSave, AddressOf CashControl_BackColorTitle_OnSave
        '
        'add backColorBidAsk
        item = panel.AddNewItem("lbl.cash.cntrl.style.backcolor.label.bid")
        item.value = mWorkspace.styles.cashCntrl.backColorLabelBidAsk.ToColor
        item.defaultValue = defaultStyle.backColorLabelBidAsk.ToColor
        AddHandler item.OnSave, AddressOf CashControl_BackColorLabelBidAsk_OnSave
        '
        'add backColorQuoteButtonTopGradient
        item = panel.AddNewItem("lbl.cash.cntrl.style.quote.button.top.gradient.color")
        item.value = mWorkspace.styles.cashCntrl.backColorQuoteButtonTop.ToColor
        item.defaultValue = defaultStyle.backColorQuoteButtonTop.ToColor
        AddHandler item.OnSave, AddressOf CashControl_QuoteButtonBackColorTopGradient_OnSave
        '
        'add backColorQuoteButtonBottomGradient
        item = panel.AddNewItem("lbl.cash.cntrl.style.quote.button.bottom.gradient.color")
        item.value = mWorkspace.styles.cashCntrl.backColorQuoteButtonBottom.ToColor
        item.defaultValue = defaultStyle.backColorQuoteButtonBottom.ToColor
        AddHandler item.OnSave, AddressOf CashControl_QuoteButtonBackColorBottomGradient_OnSave
        '
        'add backColorQuoteButtonRfsTop
        item = panel.AddNewItem("lbl.cash.cntrl.style.quote.button.rfs.top.color")
        item.value = mWorkspace.styles.cashCntrl.backColorQuoteButtonRfsTop.ToColor
        item.defaultValue = defaultStyle.backColorQuoteButtonRfsTop.ToColor
        AddHandler item.OnSave, AddressOf CashControl_QuoteButtonRfsTopBackgroundColor_OnSave
        '
        'add backColorQuoteButtonRfsBottom
        item = panel.AddNewItem("lbl.cash.cntrl.style.quote.button.rfs.bottom.color")
        item.value = mWorkspace.styles.cashCntrl.backColorQuoteButtonRfsBottom.ToColor
        item.defaultValue = defaultStyle.backColorQuoteButtonRfsBottom.ToColor
        AddHandler item.OnSave, AddressOf CashControl_QuoteButtonRfsBottomBackgroundColor_OnSave
        '
        'add foreColorPayMainText
        item = panel.AddNewItem("lbl.cash.cntrl.style.quote.button.pay.main.color")
        item.value = mWorkspace.styles.cashCntrl.foreColorPayMainText.ToColor
        item.defaultValue = defaultStyle.foreColorPayMainText.ToColor
        AddHandler item.OnSave, AddressOf CashControl_QuoteButtonPayMainTextColor_OnSave
        '
        'add foreColorReceiveMainText
        item = panel.AddNewItem("lbl.cash.cntrl.style.quote.button.receive.main.color")
        item.value = mWorkspace.styles.cashCntrl.foreColorReceiveMainText.ToColor
        item.defaultValue = defaultStyle.foreColorReceiveMainText.ToColor
        AddHandler item.OnSave, AddressOf CashControl_QuoteButtonReceiveMainTextColor_OnSave
        '
        'add backColorPips2
        item = panel.AddNewItem("lbl.cash.cntrl.style.backcolor.pips.bottom")
        item.value = mWorkspace.styles.cashCntrl.backColorPips2.ToColor
        item.defaultValue = defaultStyle.backColorPips2.ToColor
        AddHandler item.OnSave, AddressOf CashControl_BackColorPips2_OnSave
        '
        'add optionQuoteControlAboveTheMoneyBackColor
        item = panel.AddNewItem("lbl.cash.cntrl.style.options.above.the.money.back.color")
        item.value = mWorkspace.styles.cashCntrl.optionAboveTheMoneyBackground.ToColor
        item.defaultValue = defaultStyle.optionAboveTheMoneyBackground.ToColor
        AddHandler item.OnSave, AddressOf CashControl_OptionQuoteControlAboveTheMoneyBackColor_OnSave
        '
        'add optionQuoteControlBelowTheMoneyBackColor
        item = panel.AddNewItem("lbl.cash.cntrl.style.options.below.the.money.back.color")
        item.value = mWorkspace.styles.cashCntrl.optionBelowTheMoneyBackground.ToColor
        item.defaultValue = defaultStyle.optionBelowTheMoneyBackground.ToColor
        AddHandler item.OnSave, AddressOf CashControl_OptionQuoteControlBelowTheMoneyBackColor_OnSave
        '
        'add optionInvalidBidAskForeground
        item = panel.AddNewItem("lbl.cash.cntrl.style.options.invalid.bid.ask.foreground.color")
        item.value = mWorkspace.styles.cashCntrl.optionInvalidBidAskForeground.ToColor
        item.defaultValue = defaultStyle.optionInvalidBidAskForeground.ToColor
        AddHandler item.OnSave, AddressOf CashControl_InvalidBidAskForeground_OnSave
        '
        'add backColorLabelHighLow
        item = panel.AddNewItem("lbl.cash.cntrl.style.backcolor.label.high.low")
        item.value = mWorkspace.styles.cashCntrl.backColorLabelHighLow.ToColor
        item.defaultValue = defaultStyle.backColorLabelHighLow.ToColor
        AddHandler item.OnSave, AddressOf CashControl_BackColorLabelHighLow_OnSave
        '
        'add backColorValueHighLow
        item = panel.AddNewItem("lbl.cash.cntrl.style.backcolor.value.high.low")
        item.value = mWorkspace.styles.cashCntrl.backColorValueHighColor.ToColor
        item.defaultValue = defaultStyle.backColorValueHighColor.ToColor
        AddHandler item.OnSave, AddressOf CashControl_BackColorValueHighLow_OnSave
        '
        'add fontTitle
        item = panel.AddNewItem("lbl.cash.cntrl.style.font.title")
        ' Font items on this panel carry both the font and its separate fore color, each with its
        ' own default from the reset style.
        item.value = mWorkspace.styles.cashCntrl.fontTitle.ToFont
        item.defaultValue = defaultStyle.fontTitle.ToFont
        item.foreColor = mWorkspace.styles.cashCntrl.fontTitle.foreColor.ToColor
        item.defaultForeColor = defaultStyle.fontTitle.foreColor.ToColor
        AddHandler item.OnSave, AddressOf CashControl_FontTitle_OnSave
        '
        'add fontLabelBidAsk
        item = panel.AddNewItem("lbl.cash.cntrl.style.font.label.bid")
        item.value = mWorkspace.styles.cashCntrl.fontLabelBidAsk.ToFont
        item.defaultValue = defaultStyle.fontLabelBidAsk.ToFont
        item.foreColor = mWorkspace.styles.cashCntrl.fontLabelBidAsk.foreColor.ToColor
        item.defaultForeColor = defaultStyle.fontLabelBidAsk.foreColor.ToColor
        AddHandler item.OnSave, AddressOf CashControl_FontLabelBidAsk_OnSave
        '
        'add fontValueBidAsk
        item = panel.AddNewItem("lbl.cash.cntrl.style.font.value.bid")
        item.value = mWorkspace.styles.cashCntrl.fontValueBidAsk.ToFont
        item.defaultValue = defaultStyle.fontValueBidAsk.ToFont
        item.foreColor = mWorkspace.styles.cashCntrl.fontValueBidAsk.foreColor.ToColor
        item.defaultForeColor = defaultStyle.fontValueBidAsk.foreColor.ToColor
        AddHandler item.OnSave, AddressOf CashControl_FontBidAskValue_OnSave
        '
        'add fontPips
        item = panel.AddNewItem("lbl.cash.cntrl.style.font.pips")
        item.value = mWorkspace.styles.cashCntrl.fontPipts.ToFont
        item.defaultValue = defaultStyle.fontPipts.ToFont
        item.foreColor = mWorkspace.styles.cashCntrl.fontPipts.foreColor.ToColor
        item.defaultForeColor = defaultStyle.fontPipts.foreColor.ToColor
        AddHandler item.OnSave, AddressOf CashControl_FontPips_OnSave
        '
        'add fontLabelHighLow
        item = panel.AddNewItem("lbl.cash.cntrl.style.font.label.high.low")
        item.value = mWorkspace.styles.cashCntrl.fontLabelHighLow.ToFont
        item.defaultValue = defaultStyle.fontLabelHighLow.ToFont
        item.foreColor = mWorkspace.styles.cashCntrl.fontLabelHighLow.foreColor.ToColor
        item.defaultForeColor = defaultStyle.fontLabelHighLow.foreColor.ToColor
        AddHandler item.OnSave, AddressOf CashControl_FontHighLowLabel_OnSave
        '
        'add fontValueHighLow
        item = panel.AddNewItem("lbl.cash.cntrl.style.font.value.high.low")
        item.value = mWorkspace.styles.cashCntrl.fontValueHighLow.ToFont
        item.defaultValue = defaultStyle.fontValueHighLow.ToFont
        item.foreColor = mWorkspace.styles.cashCntrl.fontValueHighLow.foreColor.ToColor
        item.defaultForeColor = defaultStyle.fontValueHighLow.foreColor.ToColor
        AddHandler item.OnSave, AddressOf CashControl_FontHighLowValue_OnSave
        '
        'add panel node
        panel.AddNewNode(mStyles.Nodes, "title.cash.control")
        '
    End Sub

    ''' <summary>
    ''' Cash control font handlers each write the font and then its fore color; the color-only
    ''' handlers further down write only the color.
    ''' </summary>
    Sub CashControl_FontTitle_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.fontTitle.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.cashCntrl.fontTitle.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub CashControl_FontLabelBidAsk_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.fontLabelBidAsk.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.cashCntrl.fontLabelBidAsk.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub CashControl_FontBidAskValue_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.fontValueBidAsk.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.cashCntrl.fontValueBidAsk.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub CashControl_FontPips_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.fontPipts.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.cashCntrl.fontPipts.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub CashControl_FontHighLowLabel_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.fontLabelHighLow.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.cashCntrl.fontLabelHighLow.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub CashControl_FontHighLowValue_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.fontValueHighLow.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.cashCntrl.fontValueHighLow.foreColor.SetFrom(sender.foreColor)
    End Sub

    ''' <summary>
    ''' Each of the cash control color handlers casts the item value to Color and copies it into one
    ''' style field with SetFrom.
    ''' </summary>
    Sub CashControl_BackColorTitle_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorTitle.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_BackColorLabelBidAsk_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorLabelBidAsk.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_QuoteButtonBackColorTopGradient_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorQuoteButtonTop.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_QuoteButtonBackColorBottomGradient_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorQuoteButtonBottom.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_OptionQuoteControlAboveTheMoneyBackColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.optionAboveTheMoneyBackground.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_OptionQuoteControlBelowTheMoneyBackColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.optionBelowTheMoneyBackground.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_InvalidBidAskForeground_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.optionInvalidBidAskForeground.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_BackColorPips2_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorPips2.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_BackColorLabelHighLow_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorLabelHighLow.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_BackColorValueHighLow_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorValueHighColor.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_QuoteButtonRfsTopBackgroundColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorQuoteButtonRfsTop.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_QuoteButtonRfsBottomBackgroundColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.backColorQuoteButtonRfsBottom.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_QuoteButtonPayMainTextColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.foreColorPayMainText.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub CashControl_QuoteButtonReceiveMainTextColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.cashCntrl.foreColorReceiveMainText.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

#End Region

#Region "Grid Control Style"

    ''' <summary>
    ''' Builds the grid panel: gradient colors for even rows, odd rows, the header and the
    ''' mouse-over highlight, two fonts, the ATM row color and the empty-area back color.
    ''' </summary>
    Private Sub CreateGridStyle()
        Dim panel As PTPreferencePanel = New PTPreferencePanel(PanelRight, ToolTip)
        Dim defaultStyle As PTGridStyle
        Dim item As PTPreferenceItem
        '
        'create panel
        mPanels.Add(panel)
        AddHandler panel.OnChanged, AddressOf Panel_OnChanged
        '
        'set default style
        defaultStyle = New PTGridStyle
        defaultStyle.Reset()
        '
        'add backColorEvenRowTop
        item = panel.AddNewItem("lbl.grid.style.backcolor.even.row.top")
        ' Row and header colors come in top, middle or bottom pairs and triples, one item per
        ' stop, each saved by its own handler.
        item.value = mWorkspace.styles.grid.backColorEvenRowTop.ToColor
        item.defaultValue = defaultStyle.backColorEvenRowTop.ToColor
        AddHandler item.OnSave, AddressOf GridControl_BackColorEvenRowTop_OnSave

        '
        'add backColorEvenRowBottom
        item = panel.AddNewItem("lbl.grid.style.backcolor.even.row.bottom")
        item.value = mWorkspace.styles.grid.backColorEvenRowBottom.ToColor
        item.defaultValue = defaultStyle.backColorEvenRowBottom.ToColor
        AddHandler item.OnSave, AddressOf GridControl_BackColorEvenRowBottom_OnSave

        '
        'add backColorOddRowTop
        item = panel.AddNewItem("lbl.grid.style.backcolor.odd.row.top")
        item.value = mWorkspace.styles.grid.backColorOddRowTop.ToColor
        item.defaultValue = defaultStyle.backColorOddRowTop.ToColor
        AddHandler item.OnSave, AddressOf GridControl_BackColorOddRowTop_OnSave

        '
        'add backColorOddRowBottom
        item = panel.AddNewItem("lbl.grid.style.backcolor.odd.row.bottom")
        item.value = mWorkspace.styles.grid.backColorOddRowBottom.ToColor
        item.defaultValue = defaultStyle.backColorOddRowBottom.ToColor
        AddHandler item.OnSave, AddressOf GridControl_BackColorOddRowBottom_OnSave

        '
        'add backColorHeaderTop
        item = panel.AddNewItem("lbl.grid.style.backcolor.header.top")
        item.value = mWorkspace.styles.grid.backColorHeaderTop.ToColor
        item.defaultValue = defaultStyle.backColorHeaderTop.ToColor
        AddHandler item.OnSave, AddressOf GridControl_BackColorHeaderTop_OnSave

        '
        'add backColorHeaderMiddle
        item = panel.AddNewItem("lbl.grid.style.backcolor.header.center")
        item.value = mWorkspace.styles.grid.backColorHeaderMiddle.ToColor
        item.defaultValue = defaultStyle.backColorHeaderMiddle.ToColor
        AddHandler item.OnSave, AddressOf GridControl_BackColorHeaderMiddle_OnSave

        '
        'add backColorHeaderBottom
        item = panel.AddNewItem("lbl.grid.style.backcolor.header.bottom")
        item.value = mWorkspace.styles.grid.backColorHeaderBottom.ToColor
        item.defaultValue = defaultStyle.backColorHeaderBottom.ToColor
        AddHandler item.OnSave, AddressOf GridControl_BackColorHeaderBottom_OnSave

        '
        'add fontHeader
        item = panel.AddNewItem("lbl.grid.style.font.header")
        item.value = mWorkspace.styles.grid.fontHeader.ToFont
        item.defaultValue = defaultStyle.fontHeader.ToFont
        item.foreColor = mWorkspace.styles.grid.fontHeader.foreColor.ToColor
        item.defaultForeColor = defaultStyle.fontHeader.foreColor.ToColor
        AddHandler item.OnSave, AddressOf GridControl_FontHeader_OnSave
        '
        'add fontRow
        item = panel.AddNewItem("lbl.grid.style.font.row")
        item.value = mWorkspace.styles.grid.fontRow.ToFont
        item.defaultValue = defaultStyle.fontRow.ToFont
        item.foreColor = mWorkspace.styles.grid.fontRow.foreColor.ToColor
        item.defaultForeColor = defaultStyle.fontRow.foreColor.ToColor
        AddHandler item.OnSave, AddressOf GridControl_FontRow_OnSave
        '
        'add mouse over highlight TOP
        item = panel.AddNewItem("lbl.grid.style.row.highlight.color.top")
        item.value = mWorkspace.styles.grid.mouseOverHighlightColorTop.ToColor
        item.defaultValue = defaultStyle.mouseOverHighlightColorTop.ToColor
        AddHandler item.OnSave, AddressOf GridControl_HighlightColorTop_OnSave
        '
        'add mouse over highlight middle
        item = panel.AddNewItem("lbl.grid.style.row.highlight.color.center")
        item.value = mWorkspace.styles.grid.mouseOverHighlightColorMiddle.ToColor
        item.defaultValue = defaultStyle.mouseOverHighlightColorMiddle.ToColor
        AddHandler item.OnSave, AddressOf GridControl_HighlightColorMiddle_OnSave
        '
        'add mouse over highlight bottom
        item = panel.AddNewItem("lbl.grid.style.row.highlight.color.bottom")
        item.value = mWorkspace.styles.grid.mouseOverHighlightColorBottom.ToColor
        item.defaultValue = defaultStyle.mouseOverHighlightColorBottom.ToColor
        AddHandler item.OnSave, AddressOf GridControl_HighlightColorBottom_OnSave
        '
        'add ATMRowColor
        item = panel.AddNewItem("lbl.grid.style.atm.row.color")
        item.value = mWorkspace.styles.grid.ATMRowColor.ToColor
        item.defaultValue = defaultStyle.ATMRowColor.ToColor
        AddHandler item.OnSave, AddressOf GridControl_ATMRowColor_OnSave
        '
        'add backcolor
        item = panel.AddNewItem("lbl.backcolor")
        ' The generic back color label is reused here; it is bound to the grid's backColorEmpty
        ' field.
        item.value = mWorkspace.styles.grid.backColorEmpty.ToColor
        item.defaultValue = defaultStyle.backColorEmpty.ToColor
        AddHandler item.OnSave, AddressOf GridControl_BackColor_OnSave

        '
        'add panel node
        panel.AddNewNode(mStyles.Nodes, "title.style.grid")
        '
    End Sub

    ''' <summary>
    ''' Grid color handlers each copy one color into the workspace grid style; the order of the
    ''' handlers in the file does not matter because each item names its own handler.
    ''' </summary>
    Sub GridControl_BackColorEvenRowTop_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorEvenRowTop.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub GridControl_BackColorEvenRowBottom_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorEvenRowBottom.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub GridControl_BackColorOddRowTop_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorOddRowTop.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub GridControl_BackColorOddRowBottom_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorOddRowBottom.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub GridControl_BackColorHeaderMiddle_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorHeaderMiddle.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub GridControl_BackColorHeaderBottom_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorHeaderBottom.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub GridControl_BackColorHeaderTop_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorHeaderTop.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub GridControl_FontHeader_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.fontHeader.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.grid.fontHeader.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub GridControl_FontRow_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.fontRow.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.grid.fontRow.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub GridControl_HighlightColorTop_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.mouseOverHighlightColorTop.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub GridControl_HighlightColorMiddle_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.mouseOverHighlightColorMiddle.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub GridControl_HighlightColorBottom_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.mouseOverHighlightColorBottom.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub GridControl_ATMRowColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.ATMRowColor.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub GridControl_BackColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.grid.backColorEmpty.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

#End Region

#Region "Price Change Style"

    ''' <summary>
    ''' Builds the price change panel: increase and decrease fore colors, the color swap duration
    ''' and a FlashModePanel that edits the flash mode through the staging field.
    ''' </summary>
    Private Sub CreatePriceChangeStyle()
        Dim panel As PTPreferencePanel = New PTPreferencePanel(PanelRight, ToolTip)
        Dim defaultStyle As PTPriceChangeStyle
        Dim item As PTPreferenceItem
        '
        'create panel
        mPanels.Add(panel)
        AddHandler panel.OnChanged, AddressOf Panel_OnChanged
        '
        'set default style
        defaultStyle = New PTPriceChangeStyle
        defaultStyle.Reset()
        '
        'add foreColorPriceIncreased
        item = panel.AddNewItem("lbl.price.change.increase.fore.color")
        item.value = mWorkspace.styles.priceChange.foreColorPriceIncreased.ToColor
        item.defaultValue = defaultStyle.foreColorPriceIncreased.ToColor
        AddHandler item.OnSave, AddressOf PriceChange_ForeColorIncrease_OnSave
        '
        'add foreColorPriceDecreased
        item = panel.AddNewItem("lbl.price.change.decrease.fore.color")
        item.value = mWorkspace.styles.priceChange.foreColorPriceDecreased.ToColor
        item.defaultValue = defaultStyle.foreColorPriceDecreased.ToColor
        AddHandler item.OnSave, AddressOf PriceChange_ForeColorDecrease_OnSave
        '
        'add colorSwapDuration
        item = panel.AddNewItem("lbl.price.change.color.swap.duration")
        ' The duration is held as a plain number and saved with CInt; its default is the literal
        ' 25, not a value from defaultStyle.
        item.value = mWorkspace.styles.priceChange.colorSwapDuration
        item.defaultValue = 25
        AddHandler item.OnSave, AddressOf PriceChange_ColorSwapDuration_OnSave

        '
        'add flash mode
        item = panel.AddNewItem("lbl.price.change.select.flash.mode")
        ' Loads the staging field from the workspace before the radio panel exists so that a save
        ' without any click writes back the same mode.
        mTempPriceChangeFlashMode = mWorkspace.styles.priceChange.flashMode
        ' A separate FlashModePanel instance is built each time this panel is built; earlier
        ' instances are dropped along with their panels.
        Dim flashModePanel As FlashModePanel = New FlashModePanel()
        ' The handler is attached before FlashMode is set below; this is harmless because the
        ' FlashMode setter only checks a button and never raises ModeChanged.
        AddHandler flashModePanel.ModeChanged, AddressOf PriceChange_FlashModeButton_Click
        ' The item's value holds the radio panel control itself, not a mode; the mode is tracked
        ' in mTempPriceChangeFlashMode instead.
        item.value = flashModePanel
        AddHandler item.OnSave, AddressOf PriceChange_FlashMode_OnSave
        ' Shows the current workspace mode by checking the matching radio button.
        flashModePanel.FlashMode = mWorkspace.styles.priceChange.flashMode
        '
        'add panel node
        panel.AddNewNode(mStyles.Nodes, "title.style.price.change")
        '
    End Sub

    Sub PriceChange_ForeColorIncrease_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.priceChange.foreColorPriceIncreased.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub PriceChange_ForeColorDecrease_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.priceChange.foreColorPriceDecreased.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    ''' <summary>
    ''' CInt converts the item value when saving; a value that cannot convert throws and
    ''' UpdatePreferences reports the error.
    ''' </summary>
    Sub PriceChange_ColorSwapDuration_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.priceChange.colorSwapDuration = CInt(sender.value)
    End Sub

    ''' <summary>
    ''' Ignores the item's value and writes the staging field, which holds the last mode the user
    ''' clicked or the mode loaded when the panel was built.
    ''' </summary>
    Sub PriceChange_FlashMode_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.priceChange.flashMode = mTempPriceChangeFlashMode
    End Sub

    ''' <summary>
    ''' Receives ModeChanged from the FlashModePanel and copies the panel's mode into the staging
    ''' field.
    ''' </summary>
    Sub PriceChange_FlashModeButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim flashModePanel As FlashModePanel = CType(sender, FlashModePanel)
        Dim style As PTPriceChangeStyle.FlashModes = flashModePanel.FlashMode
        ' Clicking the radio button that is already selected changes nothing, so Apply is left as
        ' it is.
        If mTempPriceChangeFlashMode = style Then
            Exit Sub
        End If

        ' A real change updates the staging value and enables Apply directly, because this control
        ' does not raise the preference panel's OnChanged event.
        mTempPriceChangeFlashMode = style
        ButtonApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Panel of three auto-sized radio buttons (off, background, foreground) that exposes the
    ''' chosen mode through FlashMode and reports user clicks through ModeChanged.
    ''' </summary>
    Public Class FlashModePanel
        Inherits System.Windows.Forms.Panel
        ''' <summary>
        ''' Backing field for FlashMode; it is set both by the property setter and by the click
        ''' handler.
        ''' </summary>
        Private m_flashMode As PTPriceChangeStyle.FlashModes

        ''' <summary>
        ''' WithEvents lets RadioButton_Click attach to all three buttons through its Handles
        ''' clause.
        ''' </summary>
        Private WithEvents flashOffSelectButton As RadioButton
        Private WithEvents backgroundFlashSelectButton As RadioButton
        Private WithEvents foregroundFlashSelectButton As RadioButton


        ''' <summary>
        ''' Raised only from RadioButton_Click through OnModeChanged, so only user clicks raise it
        ''' and setting FlashMode does not.
        ''' </summary>
        Public Event ModeChanged As EventHandler

        ''' <summary>
        ''' The buttons are created with names and string-key tags but no text; UpdateButtonText
        ''' supplies the text and positions.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            SuspendLayout()


            AutoSize = True


            flashOffSelectButton = New RadioButton()
            flashOffSelectButton.Name = "Off"
            flashOffSelectButton.Tag = "action.off.titlecase"
            flashOffSelectButton.AutoSize = True


            backgroundFlashSelectButton = New RadioButton()
            backgroundFlashSelectButton.Name = "Background"
            backgroundFlashSelectButton.Tag = "lbl.background.titlecase"
            backgroundFlashSelectButton.AutoSize = True

            foregroundFlashSelectButton = New RadioButton()
            foregroundFlashSelectButton.Name = "Foreground"
            foregroundFlashSelectButton.Tag = "lbl.foreground.titlecase"
            foregroundFlashSelectButton.AutoSize = True


            Controls.Add(flashOffSelectButton)
            Controls.Add(backgroundFlashSelectButton)
            Controls.Add(foregroundFlashSelectButton)
            ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Getter returns the last mode set in code or chosen by a click.
        ''' </summary>
        Public Property FlashMode As PTPriceChangeStyle.FlashModes
            Get
                Return m_flashMode
            End Get
            Set(ByVal value As PTPriceChangeStyle.FlashModes)
                ' Stores the mode first, then reflects it on the buttons; checking one button
                ' unchecks the others because they share this container.
                m_flashMode = value
                Select Case value
                    Case PTPriceChangeStyle.FlashModes.Off
                        flashOffSelectButton.Checked = True
                        Exit Select
                    Case PTPriceChangeStyle.FlashModes.Background
                        backgroundFlashSelectButton.Checked = True
                        Exit Select
                    ' Any mode other than Off or Background, including Foreground, checks the
                    ' foreground button.
                    Case Else
                        foregroundFlashSelectButton.Checked = True
                        Exit Select
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Looks up each button's text by the string key in its Tag, then lays the buttons out in a
        ''' row from the width of the off button.
        ''' </summary>
        Public Sub UpdateButtonText(ByVal strings As PTStrings)
            flashOffSelectButton.Text = strings.GetValue(CStr(flashOffSelectButton.Tag))
            backgroundFlashSelectButton.Text = strings.GetValue(CStr(backgroundFlashSelectButton.Tag))
            foregroundFlashSelectButton.Text = strings.GetValue(CStr(foregroundFlashSelectButton.Tag))

            ' set x co-ordinates to offset text when translated text is longer
            backgroundFlashSelectButton.Left = flashOffSelectButton.Left + 5 + flashOffSelectButton.Width
            ' Each button starts 5 pixels after the previous one ends, for example off at left 0
            ' and width 40 puts background at 45, and background width 90 puts foreground at 140.
            foregroundFlashSelectButton.Left = backgroundFlashSelectButton.Left + 5 + backgroundFlashSelectButton.Width
        End Sub

        ''' <summary>
        ''' Overridable hook so a derived panel can intercept the event; it passes Me as the sender,
        ''' which PriceChange_FlashModeButton_Click relies on when it casts the sender.
        ''' </summary>
        Protected Overridable Sub OnModeChanged(ByVal e As EventArgs)
            RaiseEvent ModeChanged(Me, e)
        End Sub

        ''' <summary>
        ''' Handles clicks on all three buttons and maps the clicked button's Name back to a mode
        ''' before notifying listeners.
        ''' </summary>
        Private Sub RadioButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles flashOffSelectButton.Click, backgroundFlashSelectButton.Click, foregroundFlashSelectButton.Click
            ' The mapping depends on the Name strings set in InitializeComponent; renaming a
            ' button there without changing the cases here would send it to the Else branch.
            Dim name As String = CType(sender, RadioButton).Name
            Select Case name
                Case "Off"
                    m_flashMode = PTPriceChangeStyle.FlashModes.Off
                    Exit Select
                Case "Background"
                    m_flashMode = PTPriceChangeStyle.FlashModes.Background
                    Exit Select
                ' Any name other than "Off" or "Background" maps to Foreground.
                Case Else
                    m_flashMode = PTPriceChangeStyle.FlashModes.Foreground
                    Exit Select
            End Select
            ' Raised even when the mode did not change; the form-side handler filters that case
            ' out.
            OnModeChanged(e)
        End Sub
    End Class

#End Region

#Region "Margin Level Style"

    ''' <summary>
    ''' Builds the accounts panel: colors for the minimum and maintenance margin levels and a flag
    ''' for showing margin as utilization.
    ''' </summary>
    Private Sub CreateMarginLevelStyle()
        Dim panel As PTPreferencePanel = New PTPreferencePanel(PanelRight, ToolTip)
        Dim defaultStyle As PTMarginLevelStyle
        Dim item As PTPreferenceItem
        '
        'create panel
        mPanels.Add(panel)
        AddHandler panel.OnChanged, AddressOf Panel_OnChanged
        '
        'set default style
        defaultStyle = New PTMarginLevelStyle
        defaultStyle.Reset()
        '
        'add foreColorMinimum
        item = panel.AddNewItem("lbl.margin.level.fore.color.minimum")
        item.value = mWorkspace.styles.marginLevel.foreColorMinimum.ToColor
        item.defaultValue = defaultStyle.foreColorMinimum.ToColor
        AddHandler item.OnSave, AddressOf MarginLevel_ForeColorMinimum_OnSave
        '
        'add foreColorMaintenance
        item = panel.AddNewItem("lbl.margin.level.fore.color.maintenance")
        item.value = mWorkspace.styles.marginLevel.foreColorMaintenance.ToColor
        item.defaultValue = defaultStyle.foreColorMaintenance.ToColor
        AddHandler item.OnSave, AddressOf MarginLevel_ForeColorMaintenance_OnSave
        '
        'add showMarginUtilization
        item = panel.AddNewItem("lbl.account.summary.show.margin.percent.as.margin.utilization.titlecase")
        ' Boolean item with a literal default of False.
        item.value = mWorkspace.styles.marginLevel.showMarginUtilization
        item.defaultValue = False
        AddHandler item.OnSave, AddressOf MarginLevel_ShowMarginUtilization_OnSave
        '
        'add panel node
        panel.AddNewNode(mStyles.Nodes, "title.accounts")
        '
    End Sub

    ''' <summary>
    ''' The two margin color handlers copy a Color into the style; the utilization handler below
    ''' stores a Boolean.
    ''' </summary>
    Sub MarginLevel_ForeColorMinimum_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.marginLevel.foreColorMinimum.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub MarginLevel_ForeColorMaintenance_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.marginLevel.foreColorMaintenance.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub MarginLevel_ShowMarginUtilization_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.marginLevel.showMarginUtilization = CBool(sender.value)
    End Sub

#End Region

#Region "OrderForm Style"

    ''' <summary>
    ''' Builds the order form panel with gradient, border, text and background colors, a label font
    ''' and four display flags, all bound to the workspace orderForm style.
    ''' </summary>
    Private Sub CreateOrderFormStyle()
        Dim panel As PTPreferencePanel = New PTPreferencePanel(PanelRight, ToolTip)
        Dim defaultStyle As PTWindowOrderStyle
        Dim item As PTPreferenceItem
        '
        'create panel
        mPanels.Add(panel)
        AddHandler panel.OnChanged, AddressOf Panel_OnChanged
        '
        'set default style
        defaultStyle = New PTWindowOrderStyle
        defaultStyle.Reset()
        '
        'add backColorOpenTopGradient
        item = panel.AddNewItem("lbl.order.form.open.back.top.gradient.color")
        ' The open-ticket and close-ticket backgrounds each take a top and a bottom gradient
        ' color, edited as two separate items.
        item.value = mWorkspace.styles.orderForm.backColorOpenTicketTopGradientColor.ToColor
        item.defaultValue = defaultStyle.backColorOpenTicketTopGradientColor.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_BackColorOpenTopGradient_OnSave
        '
        'add backColorOpenBottomGradient
        item = panel.AddNewItem("lbl.order.form.open.back.bottom.gradient.color")
        item.value = mWorkspace.styles.orderForm.backColorOpenTicketBottomGradientColor.ToColor
        item.defaultValue = defaultStyle.backColorOpenTicketBottomGradientColor.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_BackColorOpenBottomGradient_OnSave
        '
        'add backColorCloseTopGradient
        item = panel.AddNewItem("lbl.order.form.close.back.top.gradient.color")
        item.value = mWorkspace.styles.orderForm.backColorCloseTicketTopGradientColor.ToColor
        item.defaultValue = defaultStyle.backColorCloseTicketTopGradientColor.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_BackColorCloseTopGradient_OnSave
        '
        'add backColorCloseBottomGradient
        item = panel.AddNewItem("lbl.order.form.close.back.bottom.gradient.color")
        item.value = mWorkspace.styles.orderForm.backColorCloseTicketBottomGradientColor.ToColor
        item.defaultValue = defaultStyle.backColorCloseTicketBottomGradientColor.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_BackColorCloseBottomGradient_OnSave
        '
        'add backColorCostSummaryPanel
        item = panel.AddNewItem("lbl.order.form.cost.summary.panel.back.color")
        item.value = mWorkspace.styles.orderForm.costSummaryPanelBackgroundColor.ToColor
        item.defaultValue = defaultStyle.costSummaryPanelBackgroundColor.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_BackColorCostSummaryPanel_OnSave
        '
        'add foreColorMainLabelText
        item = panel.AddNewItem("lbl.order.form.main.label.color")
        ' This and the following color items set a value and a save handler but no defaultValue.
        item.value = mWorkspace.styles.orderForm.foreColorMainLabelText.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_MainLabelTextColor_OnSave
        '
        'add LegAnalyticsTextColor
        item = panel.AddNewItem("lbl.order.form.leg.analytics.color")
        item.value = mWorkspace.styles.orderForm.foreColorLegAnalyticsText.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_LegAnalyticsTextColor_OnSave
        '
        'add backColorOrderControls
        item = panel.AddNewItem("lbl.order.form.control.back.color")
        item.value = mWorkspace.styles.orderForm.backColorOrderControls.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_ControlBackgroundColor_OnSave
        '
        'add DataDisplayBorder
        item = panel.AddNewItem("lbl.order.form.data.border")
        item.value = mWorkspace.styles.orderForm.backColorDataDisplayBorder.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_DataDisplayBorder_OnSave
        '
        'add backColorDataDisplayTopGradient
        item = panel.AddNewItem("lbl.order.form.data.back.top.gradient.color")
        item.value = mWorkspace.styles.orderForm.backColorDataDisplayTopGradientColor.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_DataDisplayTopBackgroundColor_OnSave
        '
        'add backColorDataDisplayBottomGradient
        item = panel.AddNewItem("lbl.order.form.data.back.bottom.gradient.color")
        item.value = mWorkspace.styles.orderForm.backColorDataDisplayBottomGradientColor.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_DataDisplayBottomBackgroundColor_OnSave
        '
        'add foreColorDataDisplayText
        item = panel.AddNewItem("lbl.order.form.data.fore.color")
        item.value = mWorkspace.styles.orderForm.foreColorDataDisplayText.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_DataDisplayTextColor_OnSave
        '
        'add GroupBoxBorder
        item = panel.AddNewItem("lbl.order.form.group.box.border")
        item.value = mWorkspace.styles.orderForm.backColorGroupBoxBorder.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_GroupBoxBorder_OnSave
        '
        'add colorOuterControlBorder
        item = panel.AddNewItem("lbl.order.form.outer.border")
        item.value = mWorkspace.styles.orderForm.backColorOuterBorder.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_OuterControlBorder_OnSave
        '
        'add backColorTabPanelBorder
        item = panel.AddNewItem("lbl.order.form.tab.panel.border")
        item.value = mWorkspace.styles.orderForm.backColorTabPanelBorder.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_TabPanelBorder_OnSave
        '
        'add fontLabel
        item = panel.AddNewItem("lbl.order.form.font.label.titlecase")
        ' The only font item on this panel; as elsewhere, the font and its fore color are saved
        ' together by one handler.
        item.value = mWorkspace.styles.orderForm.fontLabel.ToFont
        item.defaultValue = defaultStyle.fontLabel.ToFont
        item.foreColor = mWorkspace.styles.orderForm.fontLabel.foreColor.ToColor
        item.defaultForeColor = defaultStyle.fontLabel.foreColor.ToColor
        AddHandler item.OnSave, AddressOf OrderForm_FontLabel_OnSave
        '
        'add showDottedLine
        item = panel.AddNewItem("lbl.order.form.show.dotted.line.titlecase")
        ' The four flag items save through CBool; their defaults are literal values rather than
        ' values taken from defaultStyle.
        item.value = mWorkspace.styles.orderForm.showDottedLine
        item.defaultValue = False
        AddHandler item.OnSave, AddressOf OrderForm_ShowDottedLine_OnSave
        '
        'add ShowCommission
        item = panel.AddNewItem("lbl.order.form.show.commission.titlecase")
        item.value = mWorkspace.styles.orderForm.showCommission
        item.defaultValue = True
        AddHandler item.OnSave, AddressOf OrderForm_ShowCommission_OnSave
        '
        'add ShowTradingImplications
        item = panel.AddNewItem("lbl.order.form.show.margin.implication.titlecase")
        item.value = mWorkspace.styles.orderForm.showTradingImplications
        item.defaultValue = False
        AddHandler item.OnSave, AddressOf OrderForm_ShowTradingImplications_OnSave
        '
        'add UsePiptsStyleForSellBuyButtons
        item = panel.AddNewItem("lbl.order.form.use.pips.style.for.sell.buy.buttons.titlecase")
        item.value = mWorkspace.styles.orderForm.usePipsStyleForSellBuyButtons
        item.defaultValue = False
        AddHandler item.OnSave, AddressOf OrderForm_UsePiptsStyleForSellBuyButtons_OnSave
        '
        'add panel node
        panel.AddNewNode(mStyles.Nodes, "title.order.form")
        '
    End Sub

    ''' <summary>
    ''' Order form color handlers each copy one Color into the matching workspace field with
    ''' SetFrom.
    ''' </summary>
    Sub OrderForm_BackColorOpenTopGradient_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorOpenTicketTopGradientColor.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_BackColorOpenBottomGradient_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorOpenTicketBottomGradientColor.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_BackColorCloseTopGradient_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorCloseTicketTopGradientColor.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_BackColorCloseBottomGradient_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorCloseTicketBottomGradientColor.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_BackColorCostSummaryPanel_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.costSummaryPanelBackgroundColor.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_MainLabelTextColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.foreColorMainLabelText.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_LegAnalyticsTextColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.foreColorLegAnalyticsText.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_ControlBackgroundColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorOrderControls.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_DataDisplayBorder_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorDataDisplayBorder.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_DataDisplayTopBackgroundColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorDataDisplayTopGradientColor.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_DataDisplayBottomBackgroundColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorDataDisplayBottomGradientColor.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_DataDisplayTextColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.foreColorDataDisplayText.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_GroupBoxBorder_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorGroupBoxBorder.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_OuterControlBorder_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorOuterBorder.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub OrderForm_TabPanelBorder_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.backColorTabPanelBorder.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    ''' <summary>
    ''' Writes the label font and then its fore color.
    ''' </summary>
    Sub OrderForm_FontLabel_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.fontLabel.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.orderForm.fontLabel.foreColor.SetFrom(sender.foreColor)
    End Sub

    ''' <summary>
    ''' The four flag handlers assign plain Boolean fields directly, without SetFrom.
    ''' </summary>
    Private Sub OrderForm_ShowDottedLine_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.showDottedLine = CBool(sender.value)
    End Sub

    Private Sub OrderForm_ShowCommission_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.showCommission = CBool(sender.value)
    End Sub

    Private Sub OrderForm_ShowTradingImplications_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.showTradingImplications = CBool(sender.value)
    End Sub

    Private Sub OrderForm_UsePiptsStyleForSellBuyButtons_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.orderForm.usePipsStyleForSellBuyButtons = CBool(sender.value)
    End Sub

#End Region

#Region "Tab Styles"

    ''' <summary>
    ''' Builds the tab panel with back colors and fonts for selected and unselected tabs, defaulted
    ''' from a reset PTTabStyle.
    ''' </summary>
    Private Sub CreateTabStyle()
        Dim panel As PTPreferencePanel = New PTPreferencePanel(PanelRight, ToolTip)
        Dim defaultStyle As PTTabStyle
        Dim item As PTPreferenceItem
        '
        'create panel
        mPanels.Add(panel)
        AddHandler panel.OnChanged, AddressOf Panel_OnChanged
        '
        'set default style
        defaultStyle = New PTTabStyle
        defaultStyle.Reset()
        '
        'add backColorUnselectedTab
        item = panel.AddNewItem("lbl.tab.style.backcolor.unselected.tab")
        ' Color items for the two tab states; the fonts below also carry fore colors.
        item.value = mWorkspace.styles.tabStyle.backColorUnselectedTab.ToColor
        item.defaultValue = defaultStyle.backColorUnselectedTab.ToColor
        AddHandler item.OnSave, AddressOf TabStyle_BackColorUnselectedTab_OnSave
        '
        'add backColorSelectedTab
        item = panel.AddNewItem("lbl.tab.style.backcolor.selected.tab")
        item.value = mWorkspace.styles.tabStyle.backColorSelectedTab.ToColor
        item.defaultValue = defaultStyle.backColorSelectedTab.ToColor
        AddHandler item.OnSave, AddressOf TabStyle_BackColorSelectedTab_OnSave
        '
        'add fontUnSelectedTab
        item = panel.AddNewItem("lbl.tab.style.font.unselected.tab")
        item.value = mWorkspace.styles.tabStyle.fontUnselectedTab.ToFont
        item.defaultValue = defaultStyle.fontUnselectedTab.ToFont
        item.foreColor = mWorkspace.styles.tabStyle.fontUnselectedTab.foreColor.ToColor
        item.defaultForeColor = defaultStyle.fontUnselectedTab.foreColor.ToColor
        AddHandler item.OnSave, AddressOf TabStyle_FontUnSelectedTab_OnSave
        '
        'add fontSelectedTab
        item = panel.AddNewItem("lbl.tab.style.font.selected.tab")
        item.value = mWorkspace.styles.tabStyle.fontSelectedTab.ToFont
        item.defaultValue = defaultStyle.fontSelectedTab.ToFont
        item.foreColor = mWorkspace.styles.tabStyle.fontSelectedTab.foreColor.ToColor
        item.defaultForeColor = defaultStyle.fontSelectedTab.foreColor.ToColor
        AddHandler item.OnSave, AddressOf TabStyle_FontSelectedTab_OnSave
        '
        'add panel node
        panel.AddNewNode(mStyles.Nodes, "title.tabs")
        '
    End Sub

    ''' <summary>
    ''' Tab color and font handlers follow the same SetFrom pattern as the other style sections.
    ''' </summary>
    Sub TabStyle_BackColorUnselectedTab_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.tabStyle.backColorUnselectedTab.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub TabStyle_BackColorSelectedTab_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.tabStyle.backColorSelectedTab.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Sub TabStyle_FontUnSelectedTab_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.tabStyle.fontUnselectedTab.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.tabStyle.fontUnselectedTab.foreColor.SetFrom(sender.foreColor)
    End Sub

    Sub TabStyle_FontSelectedTab_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.tabStyle.fontSelectedTab.SetFrom(CType(sender.value, Font))
        mWorkspace.styles.tabStyle.fontSelectedTab.foreColor.SetFrom(sender.foreColor)
    End Sub

#End Region

#Region "New Transactiosn"

    ''' <summary>
    ''' Builds the deal feed panel: text color, bold and italic flags, display period, play-audio
    ''' flag and audio file item with play and stop buttons.
    ''' </summary>
    Private Sub CreateNewTransactionStyle()
        Dim panel As PTPreferencePanel = New PTPreferencePanel(PanelRight, ToolTip)
        Dim defaultStyle As PTNewTransactionStyle
        Dim itm As PTPreferenceItem
        Dim cmdButton As Button
        '
        'create panel
        mPanels.Add(panel)
        AddHandler panel.OnChanged, AddressOf Panel_OnChanged
        '
        'add font color
        defaultStyle = New PTNewTransactionStyle
        ' The reset style supplies defaults only for color, bold and italic; the period and audio
        ' items default to their loaded values.
        defaultStyle.Reset()
        itm = panel.AddNewItem("lbl.new.trans.font.color")
        ' This item edits a color, yet it also sets defaultForeColor on the next line; the save
        ' handler reads only value.
        itm.value = mWorkspace.styles.newTransaction.fontForeColor.ToColor
        itm.defaultValue = defaultStyle.fontForeColor.ToColor
        itm.defaultForeColor = defaultStyle.fontForeColor.ToColor
        AddHandler itm.OnSave, AddressOf NewTransaction_ForegroundColor_OnSave
        '
        'add Bold
        itm = panel.AddNewItem("lbl.new.trans.font.bold")
        ' Bold and italic are stored as separate flags rather than as a font.
        itm.value = mWorkspace.styles.newTransaction.bold
        itm.defaultValue = defaultStyle.bold
        AddHandler itm.OnSave, AddressOf NewTransaction_Bold_OnSave
        '
        'add Italic
        itm = panel.AddNewItem("lbl.new.trans.font.italic")
        itm.value = mWorkspace.styles.newTransaction.italic
        itm.defaultValue = defaultStyle.italic
        AddHandler itm.OnSave, AddressOf NewTransaction_Italic_OnSave
        '
        'add new transaction Display period
        itm = panel.AddNewItem("lbl.new.trans.period.in.sed")
        ' Saved with CInt by NewTransaction_DisplayPeriod_OnSave.
        itm.value = mWorkspace.styles.newTransaction.displayPeriodInSec
        ' The default equals the value loaded when the panel was built, so the default button
        ' returns to that loaded setting rather than to a built-in one.
        itm.defaultValue = itm.value
        AddHandler itm.OnSave, AddressOf NewTransaction_DisplayPeriod_OnSave
        '
        'add new transaction play audio
        itm = panel.AddNewItem("lbl.new.trans.play.audio")
        itm.value = mWorkspace.styles.newTransaction.playAudio
        itm.defaultValue = itm.value
        AddHandler itm.OnSave, AddressOf NewTransaction_PlayAudio_OnSave
        '
        'add new transaction audio file
        itm = panel.AddNewItem("lbl.new.trans.audio.file")
        ' Holds a file path or a bare file name as a string; isFile and fileFilter make the item a
        ' file picker.
        itm.value = mWorkspace.styles.newTransaction.audioFile
        itm.defaultValue = itm.value
        itm.isFile = True
        itm.fileFilter = mStrings.GetValue("other.filter.open.audio.file")
        ' The sounds folder is both the picker's starting folder and the folder
        ' NewTransaction_AudioFile_OnSave compares against when shortening the path.
        itm.defaultFolder = Main.Main.config.soundsFolder
        AddHandler itm.OnSave, AddressOf NewTransaction_AudioFile_OnSave
        '
        'add new transaction audio file play button
        cmdButton = New Button
        ' The play and stop buttons are added to the audio file item's extra controls so they are
        ' laid out with that item.
        itm.extraControls.Add(cmdButton)
        cmdButton.Name = "Play-Audio"
        ' The first two images of ImageList16 are used for play and stop.
        cmdButton.Image = ImageList16.Images(0)
        ' Makes each button square by matching its width to its current height.
        cmdButton.Width = cmdButton.Height
        ToolTip.SetToolTip(cmdButton, mStrings.GetValue("ttip.button.play.audio"))
        ' Both buttons share mWaveFile, so stop acts on whatever play started, including a sound
        ' started from the alerts panel.
        AddHandler cmdButton.Click, AddressOf NewTransaction_PlayAudio_Play
        '
        'add new transaction audio file stop button
        cmdButton = New Button
        itm.extraControls.Add(cmdButton)
        cmdButton.Name = "Stop-Play"
        cmdButton.Image = ImageList16.Images(1)
        cmdButton.Width = cmdButton.Height
        ToolTip.SetToolTip(cmdButton, mStrings.GetValue("ttip.button.stop.audio"))
        AddHandler cmdButton.Click, AddressOf NewTransaction_PlayAudio_Stop
        '
        'add panel node
        panel.AddNewNode(mStyles.Nodes, "title.deal.feed.new.transaction")
        '
    End Sub

    ''' <summary>
    ''' Saves only the color; bold and italic are saved by their own handlers.
    ''' </summary>
    Sub NewTransaction_ForegroundColor_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.newTransaction.fontForeColor.SetFrom(CType(sender.value, System.Drawing.Color))
    End Sub

    Private Sub NewTransaction_DisplayPeriod_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.newTransaction.displayPeriodInSec = CInt(sender.value)
    End Sub

    Private Sub NewTransaction_PlayAudio_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.newTransaction.playAudio = CBool(sender.value)
    End Sub

    ''' <summary>
    ''' Plays the audio file of the item found in the clicked button's Tag; it returns quietly if
    ''' the button, the item or a string value is missing, and reports any exception through
    ''' mMsgBox.
    ''' </summary>
    Private Sub NewTransaction_PlayAudio_Play(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' CType throws for a sender that is not a Button, and the Catch below reports it; the
            ' Nothing check covers a sender of Nothing.
            Dim cg As Button = CType(sender, Button)
            If cg Is Nothing Then
                Exit Sub
            End If
            ' Expects the button's Tag to hold the owning PTPreferenceItem; a Tag of another type
            ' throws InvalidCastException, which is reported below.
            Dim item As PTPreferenceItem = CType(cg.Tag, PTPreferenceItem)
            If item Is Nothing Then
                Exit Sub
            End If
            ' An empty item value leaves nothing to play.
            If item.value Is Nothing Then
                Exit Sub
            End If
            ' Non-string values are skipped so that CStr below only receives text.
            If Not TypeOf item.value Is String Then
                Exit Sub
            End If
            ' Passes the stored value as it stands, which may be a bare file name after a save.
            mWaveFile.Play(CStr(item.value))
        Catch ex As Exception
            ' Playback errors are shown to the user instead of being thrown out of the click
            ' event.
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stops the shared player; errors are shown rather than thrown out of the event.
    ''' </summary>
    Private Sub NewTransaction_PlayAudio_Stop(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            mWaveFile.StopLoop()
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Normalizes the chosen path before storing it: null or empty becomes String.Empty, and a file
    ''' that Main.Main.FileContainedInFolder reports as inside the item's default folder is reduced
    ''' to its file name.
    ''' </summary>
    Private Sub NewTransaction_AudioFile_OnSave(ByRef sender As PTPreferenceItem)
        Dim value As String = CStr(sender.value)
        If String.IsNullOrEmpty(value) Then
            value = String.Empty
        ElseIf Main.Main.FileContainedInFolder(value, sender.defaultFolder) Then
            ' For example, a chosen file at soundsFolder\ding.wav is stored as ding.wav, while a
            ' file in another folder keeps its full path.
            value = Path.GetFileName(value)
        End If
        ' The workspace receives the normalized value.
        mWorkspace.styles.newTransaction.audioFile = value
        ' sender is ByRef and the normalized value is written back to the item, so the editor
        ' shows what was stored.
        sender.value = value
    End Sub

    Private Sub NewTransaction_Bold_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.newTransaction.bold = CBool(sender.value)
    End Sub

    Private Sub NewTransaction_Italic_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.newTransaction.italic = CBool(sender.value)
    End Sub

#End Region

#Region "Price Alert Style"

    ''' <summary>
    ''' Builds the alerts panel, a copy of the deal feed audio items bound to the workspace's
    ''' priceAlerts style; it reuses the deal feed labels.
    ''' </summary>
    Private Sub CreatePriceAlertStyle()
        Dim panel As PTPreferencePanel = New PTPreferencePanel(PanelRight, ToolTip)
        Dim defaultStyle As PTPriceAlertStyle
        Dim item As PTPreferenceItem
        Dim cmdButton As Button
        '
        'create panel
        mPanels.Add(panel)
        AddHandler panel.OnChanged, AddressOf Panel_OnChanged
        '
        defaultStyle = New PTPriceAlertStyle
        defaultStyle.Reset()
        '
        'add play audio
        item = panel.AddNewItem("lbl.new.trans.play.audio")
        ' Defaults for both items on this panel equal their loaded values, so defaultStyle is
        ' reset but never read.
        item.value = mWorkspace.styles.priceAlerts.playAudio
        item.defaultValue = item.value
        AddHandler item.OnSave, AddressOf PriceAlert_PlayAudio_OnSave
        '
        'add price alert audio file
        item = panel.AddNewItem("lbl.new.trans.audio.file")
        ' Same file-picker setup as the deal feed audio item, rooted at the sounds folder.
        item.value = mWorkspace.styles.priceAlerts.audioFile
        item.defaultValue = item.value
        item.isFile = True
        item.fileFilter = mStrings.GetValue("other.filter.open.audio.file")
        item.defaultFolder = Main.Main.config.soundsFolder
        AddHandler item.OnSave, AddressOf PriceAlert_AudioFile_OnSave
        '
        'add price alert audio file play button
        cmdButton = New Button
        ' Play and stop buttons share mWaveFile with the deal feed panel's buttons.
        item.extraControls.Add(cmdButton)
        cmdButton.Name = "Play-Audio"
        cmdButton.Image = ImageList16.Images(0)
        cmdButton.Width = cmdButton.Height
        ToolTip.SetToolTip(cmdButton, mStrings.GetValue("ttip.button.play.audio"))
        AddHandler cmdButton.Click, AddressOf PriceAlert_PlayAudio_Play
        '
        'add price alert audio file stop button
        cmdButton = New Button
        item.extraControls.Add(cmdButton)
        cmdButton.Name = "Stop-Play"
        cmdButton.Image = ImageList16.Images(1)
        cmdButton.Width = cmdButton.Height
        ToolTip.SetToolTip(cmdButton, mStrings.GetValue("ttip.button.stop.audio"))
        AddHandler cmdButton.Click, AddressOf PriceAlert_PlayAudio_Stop
        '
        'add panel node
        panel.AddNewNode(mStyles.Nodes, "title.alerts")
        '
    End Sub

    ''' <summary>
    ''' Stores the play-audio flag for price alerts.
    ''' </summary>
    Private Sub PriceAlert_PlayAudio_OnSave(ByRef sender As PTPreferenceItem)
        mWorkspace.styles.priceAlerts.playAudio = CBool(sender.value)
    End Sub

    ''' <summary>
    ''' Same guard chain as the deal feed play handler: button, item from Tag, non-empty string
    ''' value, then play, with errors shown to the user.
    ''' </summary>
    Private Sub PriceAlert_PlayAudio_Play(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim cg As Button = CType(sender, Button)
            If cg Is Nothing Then
                Exit Sub
            End If
            Dim item As PTPreferenceItem = CType(cg.Tag, PTPreferenceItem)
            If item Is Nothing Then
                Exit Sub
            End If
            If item.value Is Nothing Then
                Exit Sub
            End If
            If Not TypeOf item.value Is String Then
                Exit Sub
            End If
            mWaveFile.Play(CStr(item.value))
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stops the shared player; this is the same instance the deal feed buttons use.
    ''' </summary>
    Private Sub PriceAlert_PlayAudio_Stop(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            mWaveFile.StopLoop()
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same path normalization as the deal feed audio handler, written to priceAlerts.audioFile and
    ''' back into the item.
    ''' </summary>
    Private Sub PriceAlert_AudioFile_OnSave(ByRef sender As PTPreferenceItem)
        Dim value As String = CStr(sender.value)
        If String.IsNullOrEmpty(value) Then
            value = String.Empty
        ElseIf Main.Main.FileContainedInFolder(value, sender.defaultFolder) Then
            value = Path.GetFileName(value)
        End If
        mWorkspace.styles.priceAlerts.audioFile = value
        sender.value = value
    End Sub

#End Region

#Region " Overrides: Form "

    ''' <summary>
    ''' Window title, looked up from the string table each time it is read.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.customize.display")
        End Get
    End Property

    ''' <summary>
    ''' Runs when the form loads: sets static text, builds every panel, then disables Apply.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        ' Called before CreateStyles, so SetPanelText here only sees the panels that already exist
        ' in mPanels, if any; the panels built next take their text from mStrings as they are
        ' built.
        SetLanguage()
        CreateStyles()

        ' Disabled after the build so that the form opens with nothing pending.
        ButtonApply.Enabled = False
    End Sub

    ''' <summary>
    ''' Raised by the workspace's OnLanguageUpdate; refreshes this form's own text before letting
    ''' the base class do its part.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        SetLanguage()
        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Updates the button captions and tooltips, then relabels every tree node and every panel item
    ''' from mStrings.
    ''' </summary>
    Private Sub SetLanguage()
        '
        'update button text
        ButtonCancel.Text = mStrings.GetValue("button.cancel")
        ' The cancel button takes only a caption; tooltips are set for apply, OK and reload.
        ButtonOK.Text = mStrings.GetValue("button.ok")
        ButtonApply.Text = mStrings.GetValue("button.apply")
        ButtonReload.Text = mStrings.GetValue("button.reload")
        '
        'update tooltip
        ToolTip.SetToolTip(ButtonApply, mStrings.GetValue("ttip.button.apply"))
        ToolTip.SetToolTip(ButtonOK, mStrings.GetValue("ttip.button.ok.preferences"))
        ToolTip.SetToolTip(ButtonReload, mStrings.GetValue("ttip.button.reload.workspace"))
        '
        'update treenode text
        SetNodeText(TreeView.Nodes)
        ' Runs after the node text so the panels are relabeled under the new language as well.
        SetPanelText()
    End Sub

    ''' <summary>
    ''' Gives every panel the current string table and relabels its items, then recomputes its
    ''' columns so that longer translated labels fit.
    ''' </summary>
    Private Sub SetPanelText()
        ' The null-conditional access yields Nothing when no node is selected, and TryCast yields
        ' Nothing when the selected node's Tag is not a panel.
        Dim currentPanel As PTPreferencePanel = TryCast(TreeView.SelectedNode?.Tag, PTPreferencePanel)
        For Each panel As PTPreferencePanel In mPanels
            panel.Strings = mStrings
            ' Only item text is updated on every panel; control text is updated only for the panel
            ' on screen, whose controls exist in PanelRight.
            For Each item As PTPreferenceItem In panel.items
                item.SetItemText()
                If panel Is currentPanel Then
                    item.SetControlText()
                End If
            Next
            ' Column layout is recalculated for every panel after its labels change.
            panel.SetColumns()
        Next
    End Sub

    ''' <summary>
    ''' Recursively relabels every node, using each node's Name as its string key; a node without a
    ''' Name is looked up with an empty key.
    ''' </summary>
    Private Sub SetNodeText(ByVal nodes As TreeNodeCollection)
        For Each node As TreeNode In nodes
            node.Text = mStrings.GetValue(node.Name)
            SetNodeText(node.Nodes)
        Next
    End Sub

#End Region

#Region " Create Styles "

    ''' <summary>
    ''' Root node of all style panels; rebuilt by CreateStyles and used by UpdatePreferences to find
    ''' the node to reselect after a reload.
    ''' </summary>
    Dim mStyles As TreeNode

    ''' <summary>
    ''' Rebuilds the whole tree and the panel list from the current workspace styles; OnLoadCore and
    ''' a reload both call it.
    ''' </summary>
    Private Sub CreateStyles()

        Dim key As String = "title.styles"
        ' Clearing the tree removes the old nodes and their panel tags.
        TreeView.Nodes.Clear()
        ' Cleared before the tree is rebuilt so a later selection does not call UpdateValues on a
        ' panel from the discarded build.
        mSelectedPanel = Nothing
        ' Added with the key as the node Name, so SetNodeText can look up the same key later.
        mStyles = TreeView.Nodes.Add(key, mStrings.GetValue(key))

        ' Old panels are dropped so Save runs only on panels bound to the current styles.
        mPanels.Clear()
        ' Removes any controls left from the previously shown panel.
        PanelRight.Controls.Clear()



        '
        'create window styles
        CreateWindowStylePanel()
        '
        'create Grid styles
        CreateGridStyle()
        '
        'create Cash Control styles
        CreateCashControlStyle()
        '
        'create Price change color styles
        CreatePriceChangeStyle()
        '
        'create Margin Level style
        CreateMarginLevelStyle()
        '
        'create Order Form styles
        CreateOrderFormStyle()
        '
        'create new transaction style
        If PTFormMain.DealFeedToolbarIsVisible() Then
            ' The deal feed panel is built only if the deal feed toolbar is visible at build time;
            ' the check runs again on every rebuild.
            CreateNewTransactionStyle()
        End If
        ' Panels are added to mPanels and under the styles node in this call order, which is also
        ' the order in which they are saved.
        CreatePriceAlertStyle()
        '
        'Chart Control 
        CreateChatControlStyle()
    End Sub

#End Region

#Region " Toolbar "

    ''' <summary>
    ''' Switches PanelRight to the panel of the newly selected node. The previous panel's edits are
    ''' kept in its items first, and mSelectionInProgress blocks Apply from being enabled while
    ''' controls are rebuilt.
    ''' </summary>
    Private Sub TreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterSelect
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Set before any panel work so change events raised while the panels are swapped are
            ' ignored by Panel_OnChanged.
            mSelectionInProgress = True
            '
            'update any current panel
            If mSelectedPanel IsNot Nothing Then
                ' Copies control values into the old panel's items before its controls are
                ' removed, so edits survive switching nodes.
                mSelectedPanel.UpdateValues()
                mSelectedPanel = Nothing
            End If
            '
            'hide all existing panels
            For Each ctrl As Control In PanelRight.Controls
                ' Every control is hidden before the collection is cleared; Controls.Clear
                ' detaches the controls without disposing them.
                ctrl.Visible = False
            Next
            PanelRight.Controls.Clear()
            '
            'show current panel
            If TreeView.SelectedNode Is Nothing OrElse TreeView.SelectedNode.Tag Is Nothing Then
                ' Nodes without a panel, such as the styles root, leave PanelRight empty; the
                ' Finally block still resets the flag and the cursor.
                Exit Sub
            End If
            ' The Tag must be a PTPreferencePanel; any other type throws and is reported by the
            ' Catch.
            mSelectedPanel = CType(TreeView.SelectedNode.Tag, PTPreferencePanel)
            ' Builds the selected panel's controls into PanelRight from its items.
            mSelectedPanel.CreateControls()
        Catch ex As Exception
            ' A failure while building is shown to the user; mSelectedPanel may then refer to a
            ' partly built panel.
            mMsgBox.ErrorMsg(ex)
        Finally
            ' Always cleared, including on the early exit and on errors, so Panel_OnChanged can
            ' enable Apply again.
            mSelectionInProgress = False
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Applies the edits and then closes the form.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        ' UpdatePreferences catches its own errors, so the form still closes after an apply that
        ' failed.
        ButtonApply_Click(sender, e)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reloads the workspace styles and rebuilds the panels from them, discarding edits that have
    ''' not been applied.
    ''' </summary>
    Private Sub ButtonReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonReload.Click
        UpdatePreferences(True)
    End Sub

    ''' <summary>
    ''' Runs on every close, whether by OK, Cancel or the window frame, and copies state from this
    ''' form into the workspace's preferencesForm entry.
    ''' </summary>
    Private Sub PTFormPreferences_FormClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FormClosed
        mWorkspace.preferencesForm.SetFrom(Me)
    End Sub

    ''' <summary>
    ''' Applies the current edits without closing the form.
    ''' </summary>
    Private Sub ButtonApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApply.Click
        UpdatePreferences(False)
    End Sub

    ''' <summary>
    ''' Closes without saving any panel.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Core of Apply, OK and Reload. With refreshOnly False it saves the edits and marks the
    ''' workspace and styles as changed; with True it first reloads the styles and rebuilds the
    ''' panels, then saves those reloaded values back and clears the styles' changed flag. Either
    ''' way the styles are applied to the main form, the workspace and this form.
    ''' </summary>
    Private Sub UpdatePreferences(ByVal refreshOnly As Boolean)
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The form is disabled during the update so no input arrives while panels are rebuilt
            ' or saved; the Finally block re-enables it.
            Me.Enabled = False
            ' Reload path: the main form reloads the styles, the current node's Name is
            ' remembered, the panels are rebuilt, and that node is selected again.
            If refreshOnly Then
                '
                'reload new workspace
                Main.Main.mainForm.ReloadWorkspaceStyles()
                '
                'get currently selected node to restore after workspace is reloaded
                Dim nodeName As String = String.Empty
                ' The Name is captured before CreateStyles clears the tree and its nodes.
                If TreeView.SelectedNode IsNot Nothing Then
                    nodeName = TreeView.SelectedNode.Name
                End If
                '
                'update styles
                CreateStyles()
                '
                'restore selected node
                If Not String.IsNullOrEmpty(nodeName) Then
                    ' Looks up the node by key among the children of the new styles root;
                    ' TreeNodeCollection returns Nothing for a missing key, which clears the
                    ' selection. Setting the node raises AfterSelect, which shows the new panel.
                    TreeView.SelectedNode = mStyles.Nodes(nodeName)
                End If
            End If
            '
            'update the current panel
            If mSelectedPanel IsNot Nothing Then
                ' Pulls the on-screen control values into the shown panel's items so Save sees
                ' them.
                mSelectedPanel.UpdateValues()
            End If
            '
            'Save prefs
            For Each panel As PTPreferencePanel In mPanels
                ' Save fires each item's OnSave handler, which writes into mWorkspace.styles; the
                ' handlers in this file do the actual copying.
                panel.Save()
            Next
            '
            'update shortcut menu
            Main.Main.mainForm.UpdateStyle()
            '
            'Apply styles to the current workspace
            mWorkspace.ApplyStyles()
            '
            'Update this form's style
            UpdateStyle()
            '
            'Save styles
            If Not refreshOnly Then
                ' Only Apply and OK mark the workspace as changed; Reload leaves that flag alone.
                mWorkspace.changed = True
            End If
            ' For example, Apply sets the styles' changed flag to True and Reload sets it to
            ' False.
            mWorkspace.styles.changed = Not refreshOnly
            ' Nothing is pending after a successful update; after an error the Catch skips this
            ' line and Apply stays as it was.
            ButtonApply.Enabled = False
            '
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
            ' Runs even after an error so the form never stays disabled.
            Me.Enabled = True
            ' The buttons are re-enabled one by one in case any of them was disabled elsewhere.
            ButtonOK.Enabled = True
            ButtonCancel.Enabled = True
            ButtonReload.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Shared OnChanged handler for every panel; it enables Apply for user edits.
    ''' </summary>
    Private Sub Panel_OnChanged(ByVal sender As System.Object)
        ' Changes raised while TreeView_AfterSelect is rebuilding controls are ignored, and an
        ' Apply button that is already enabled is left as it is.
        If ButtonApply.Enabled = False And mSelectionInProgress = False Then
            ButtonApply.Enabled = True
        End If
    End Sub

#End Region

End Class
End Namespace
