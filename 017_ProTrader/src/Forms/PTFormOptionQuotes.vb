' Shows an option chain for the symbol held in row 0 of the inherited quote grid, with one tab per
' expiry across the top and a strike-sorted grid of call or put quotes for the selected expiry
' below. Price updates enter through BackgroundWork, which lets the base form do its work first,
' caches the company prices, rebuilds the expiry tabs when the symbol changes and then calls
' UpdateGrid. UpdateGrid builds bulk merge rows keyed by strike. It merges them only if
' mParametersGUID still holds the value it started with, so a tab switch or a call/put toggle that
' issues a newer GUID wins over older work still in flight. The at-the-money index from each
' accepted merge drives bold highlighting and the scroll position. Grid events turn rows into
' order forms, depth tooltips and price alerts.
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces
Imports FxBPrices

Imports Models
Imports Models.Application
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.Main

Namespace Forms
''' <summary>
''' Option-chain form on top of the cash quote form. Where the historical form type is detected with
''' TypeOf Me, expiries come from the cached company prices instead of from the symbol's short name.
''' </summary>
Public Class PTFormOptionQuotes
    Inherits PTFormCashQuoteExp

    ''' <summary>
    ''' Latest prices for the shown symbol, set in BackgroundWork. Title, UpdateGrid and the
    ''' list-item lookups all return early or fall back while this is Nothing.
    ''' </summary>
    Protected mCurrentPrice As FxBPricesInterfaces.IPrices
    ''' <summary>
    ''' Company prices for the shown symbol, set in BackgroundWork or lazily in the selectedExpiry
    ''' setter. Nearly every handler exits early while this is Nothing, so no user action does
    ''' anything before the first price update.
    ''' </summary>
    Protected mCurrentCompanyPrices As FxBPricesInterfaces.ICompanyPrices
    ''' <summary>
    ''' Index of the tab whose text was last switched to its selected display.
    ''' SetTitleOfSelectedExpiry uses it to put the unselected text back on that tab when another
    ''' tab becomes current.
    ''' </summary>
    Dim mPrevTabIndex As Integer
    ''' <summary>
    ''' At-the-money index taken from the quote range on the last accepted merge; -1 until the first
    ''' merge. CustomDrawCell uses it to bold rows, and the MergedData handler uses it to choose the
    ''' scroll position.
    ''' </summary>
    Private mAtTheMoneyRow As Integer = -1
    ''' <summary>
    ''' Strikes sent to the grid by the previous UpdateGrid. They are compared with the new range so
    ''' that strikes which vanished can be sent as removal entries.
    ''' </summary>
    Private mShownStrikes As List(Of Double)
    Private Delegate Sub SetTabTextDelegate(ByVal intTabIndex As Integer, ByVal strText As String)
    Private Delegate Sub CreateTabPages_UIWorkDelegate(ByRef tabs As List(Of PTListItem(Of ExpiryDisplay)))
    Private Delegate Function GetSelectedTabTagDelegate() As Short
    ''' <summary>
    ''' Re-entrancy flag for the tab rebuild. A rebuild request that arrives while one is running
    ''' returns at once instead of clearing the pages a second time.
    ''' </summary>
    Private m_creatingTabs As Boolean = False
    ''' <summary>
    ''' Symbol long name the current tabs were built for. It starts empty, so the first
    ''' BackgroundWork with a real symbol always builds the tabs.
    ''' </summary>
    Private prevLongName As String = String.Empty

    ''' <summary>
    ''' Distance from the top visible row to the at-the-money row, captured just before a tab or
    ''' call/put change. MergedData restores it so the view keeps the same position around the money
    ''' after the refresh; Nothing means there is nothing to restore.
    ''' </summary>
    Private mRowFromATM As Integer? = Nothing
    ''' <summary>
    ''' Gate checked first by the link-click handler; while False, clicking a bid or ask cell never
    ''' opens an order form.
    ''' </summary>
    Protected mTradingIsAllowed As Boolean = True
    Private ReadOnly oqForTooltips As New Dictionary(Of Integer, IOptionQuote)

    Public Sub New()
        Me.New(False, True)
    End Sub
    Public Sub New(ByVal dockableWindow As Boolean)
        Me.New(False, dockableWindow)
    End Sub
    ''' <summary>
    ''' Reports False to the base form. This form relies on exactly one quote-grid row, row 0, which
    ''' holds the symbol that every lookup here reads.
    ''' </summary>
    Protected Overrides ReadOnly Property CanAddRemoveRows As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The two shorter constructors forward here with LoadedByWorkspace False. The base is always
    ''' built with True as its third argument.
    ''' </summary>
    Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The grid, tab and text setup only runs at run time, because the designer has no strings,
        ' styles or application model.
        If Not Me.DesignMode Then
            mMsgBox = ApplicationModel.AppMsgBox
            CreateOptionGridColumns()
            ' Adds the single quote-grid row. Its col.cross.rate cell is later read as row 0 to
            ' find the symbol for tabs, prices and alerts.
            Me.PTQuoteGridView.AddNewRow()
            Me.PTQuoteGridView.EnableHighlightTracking = False
            Me.PTQuoteGrid.BestFitHeight()
            ' The quote grid is docked to the top and the bottom panel fills the rest, so the
            ' option grid and tabs take all remaining height.
            Me.PTQuoteGrid.Dock = DockStyle.Top
            Me.PanelBottom.Dock = DockStyle.Fill
            ' For the non-historical form this returns early, because mCurrentCompanyPrices is
            ' still Nothing. The real tabs are built from BackgroundWork once prices arrive.
            CreateTabPages()

            mPrevTabIndex = 0

            RadioButtonCalls.Text = mStrings.GetValue("lbl.calls")
            RadioButtonPuts.Text = mStrings.GetValue("lbl.puts")
            ' Calls is the default when neither button comes out of the designer checked.
            ' UpdateGrid treats anything other than Calls as puts.
            If Not Me.RadioButtonCalls.Checked And Not Me.RadioButtonPuts.Checked Then
                RadioButtonCalls.Checked = True
            End If
            ' Starts with no expiry selected. selectedExpiry or a user click picks one, and only
            ' then does the page-changed handler load data.
            Me.TabControlExpiries.SelectedTabPageIndex = -1
            Me.MenuAddAlert.Text = mStrings.GetValue("menu.add.alert")
            ' AutoPopDelay is in milliseconds. This value keeps the depth and quote tooltips built
            ' in HoverRowCell open far longer than the default.
            ToolTip.AutoPopDelay = 86400000
        End If

    End Sub

    Public Overrides ReadOnly Property FormToolTip As ToolTip
        Get
            Return Me.ToolTip
        End Get
    End Property

    ''' <summary>
    ''' Builds the expiry list for the current symbol and hands it to the UI-thread worker. When
    ''' Symbol is omitted, it is read from the quote grid's row 0.
    ''' </summary>
    Protected Sub CreateTabPages(Optional ByVal Symbol As String = Nothing)
        Dim tabs As List(Of PTListItem(Of ExpiryDisplay))
        ' The historical form takes its expiries from the cached company prices, so it needs
        ' neither a symbol nor a short name.
        If TypeOf Me Is PTFormHistoricalOptionQuotes Then
            tabs = Main.ptApplication.GetSymbolExpiries(mCurrentCompanyPrices)
        Else
            If String.IsNullOrEmpty(Symbol) Then
                ' With no symbol on row 0 there is nothing to build, and the existing tabs are
                ' left untouched.
                Symbol = TryCast(Me.PTQuoteGridView.GetRowCellValue(0, "col.cross.rate"), String)
                If String.IsNullOrEmpty(Symbol) Then
                    Exit Sub
                End If
            End If
            Dim strShortName As String = ApplicationModel.SymbolShortName(Symbol)
            If strShortName Is Nothing Then Exit Sub
            ' Even with a valid short name, the tabs wait until company prices are cached. This
            ' keeps the tab list in step with GetSelectedListItem, which needs the same prices.
            If mCurrentCompanyPrices Is Nothing Then Exit Sub
            tabs = Main.ptApplication.ExpiryList(strShortName)
        End If
        If tabs Is Nothing Then
            Exit Sub
        End If
        ' The list passed here must come from the same source, in the same order, that
        ' GetSelectedListItem and GetPreviousListItem later index by tab position.
        createTabPages_UIWork(tabs)
    End Sub

    'Doing the UI work on a different thread (the UI thread) as we can only do that one to control the GUI
    Private Sub createTabPages_UIWork(ByRef tabs As List(Of PTListItem(Of ExpiryDisplay)))

        ' Skips rebuilding while the form is closing, so no Invoke is made against controls that
        ' are being torn down.
        If mClosing Then
            Exit Sub
        End If
        ' Called from a background price thread, this re-posts itself through Invoke and returns.
        ' The top-level control is preferred, and the tab control itself is the fallback when the
        ' form isn't parented yet.
        If Me.TabControlExpiries.InvokeRequired Then
            If Me.TopLevelControl IsNot Nothing Then
                Me.TopLevelControl.Invoke(New CreateTabPages_UIWorkDelegate(AddressOf createTabPages_UIWork), New Object() {tabs})
                Exit Sub
            End If
            Me.TabControlExpiries.Invoke(New CreateTabPages_UIWorkDelegate(AddressOf createTabPages_UIWork), New Object() {tabs})
            Exit Sub
        End If

        'we cant do this on multiple threads
        If m_creatingTabs Then
            Exit Sub
        End If
        m_creatingTabs = True

        Try
            ' Remembers the selected index before clearing, so the same position is selected again
            ' after the rebuild (for example after a language change).
            Dim selected As Integer = TabControlExpiries.SelectedTabPageIndex
            TabControlExpiries.TabPages.Clear()
            Dim indCount = 1
            For Each ep In tabs
                Dim tablePage1 As New DevExpress.XtraTab.XtraTabPage
                tablePage1.Location = New System.Drawing.Point(4, 22)
                ' The page Name is the expiry tenor. The selectedExpiry setter finds a tab by
                ' comparing this Name with the requested tenor.
                tablePage1.Name = ep.valueObject.tenor
                tablePage1.Size = New System.Drawing.Size(596, -2)
                ' TabIndex is 1-based in list order. For three expiries the pages get 1, 2 and 3.
                tablePage1.TabIndex = indCount
                indCount += 1
                ' Pages start with their unselected text. SetTitleOfSelectedExpiry later swaps the
                ' current page to the selected display text.
                tablePage1.Text = ep.valueObject.unselectedDisplay
                tablePage1.Visible = False
                ' The ExpiryDisplay is kept on the page, so the selectedExpiry getter can read its
                ' tenor without another list lookup.
                tablePage1.Tag = ep.valueObject
                tablePage1.BackColor = Main.workspace.styles.tabStyle.backColorSelectedTab.ToColor
                tablePage1.ForeColor = Main.workspace.styles.tabStyle.fontSelectedTab.foreColor.ToColor
                tablePage1.Font = Main.workspace.styles.tabStyle.fontSelectedTab.ToFont
                TabControlExpiries.TabPages.Add(tablePage1)
            Next

            ' With -1 (nothing was selected before) the control keeps whatever selection Add gave
            ' it.
            If selected > -1 Then TabControlExpiries.SelectedTabPageIndex = selected
        Finally
            ' Cleared in Finally, so an exception while building a page does not block every later
            ' rebuild.
            m_creatingTabs = False
        End Try

    End Sub


    ''' <summary>
    ''' Localized base title. Title falls back to it when there is no selection, no prices, or an
    ''' error.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.option.quotes")
        End Get
    End Property

    ''' <summary>
    ''' Builds the window title as default title, " - ", the symbol long name, then the selected
    ''' expiry's selected display text. Any failure along the way returns the default title.
    ''' </summary>
    Public Overrides ReadOnly Property Title() As String
        Get
            Dim str As String
            Try
                str = DefaultTitle
                'Has the user selected a company?
                Dim SelectedIndex As Integer = Me.GetTabSelectedIndex(Me.TabControlExpiries)
                ' All three conditions are needed because GetSelectedListItem itself returns
                ' Nothing without prices or a selected tab.
                If (mCurrentPrice IsNot Nothing) And (mCurrentCompanyPrices IsNot Nothing) And SelectedIndex <> -1 Then
                    str = str & " - " & mCurrentPrice.SymbolLongName & " "
                    Dim ExpiryDisplay As ExpiryDisplay = GetSelectedListItem.valueObject
                    str = str & " " & ExpiryDisplay.selectedDisplay
                End If
                Return str

            Catch ex As Exception
                Return Me.DefaultTitle
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Defines the option grid's columns once at construction. Returns without columns when the
    ''' string table isn't loaded.
    ''' </summary>
    Private Sub CreateOptionGridColumns()
        If mStrings Is Nothing Then
            Exit Sub
        End If
        ' The hidden columns col.cross.rate, optionquote, strike_precision and col.status carry
        ' per-row data. The strike formatter, link clicks, tooltips and alerts read them from each
        ' row.
        PtGridOptionView.CreateDataColumn("col.cross.rate", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridOptionView.CreateDataColumn("optionquote", GetType(System.Object), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridOptionView.CreateDataColumn("strike_precision", GetType(System.Object), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        ' The strike column names strike_precision as its companion column. Each row's strike is
        ' formatted with the precision UpdateGrid stores there.
        PtGridOptionView.CreateDataColumn("col.strike", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.StrikePriceString, False, 0, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "strike_precision", Nothing, 6)
        PtGridOptionView.CreateDataColumn("col.status", GetType(System.Int32), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        ' Bid and ask use the link column type, which raises LinkCellClicked to open an order
        ' form. Both, like the other price columns, name col.cross.rate as their companion column.
        PtGridOptionView.CreateDataColumn("col.bid", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyleAndLink, ptGridFormatType.ProductPriceString, False, 1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.bid", 34)
        PtGridOptionView.CreateDataColumn("col.ask", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyleAndLink, ptGridFormatType.ProductPriceString, False, 2, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.offer", 16)
        PtGridOptionView.CreateDataColumn("col.open", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.ProductPriceString, False, 3, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.applicable", 5)
        PtGridOptionView.CreateDataColumn("col.high", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.ProductPriceString, False, 4, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.applicable", 0)
        PtGridOptionView.CreateDataColumn("col.low", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.ProductPriceString, False, 5, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.applicable", 0)
        PtGridOptionView.CreateDataColumn("col.chg", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 6, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.applicable", 35)
        PtGridOptionView.CreateDataColumn("col.last", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.ProductPriceString, False, 7, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.applicable", 24)
        PtGridOptionView.CreateDataColumn("col.prob.percentage", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 8, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, "lbl.no.applicable", -16)
        PtGridOptionView.CreateDataColumn("col.range", GetType(System.Double), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 9, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.applicable", 30)
        PtGridOptionView.CreateDataColumn("col.percent.chg", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 10, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, "lbl.no.applicable", 10)
        ' Numeric greeks use fixed patterns: two decimals for delta and four for the others.
        ' Percentage-style columns are typed String because UpdateGrid stores preformatted text in
        ' them.
        PtGridOptionView.CreateDataColumn("col.delta", GetType(System.Double), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 11, DevExpress.Utils.FormatType.None, "#.00", -1, Nothing, Nothing, "lbl.no.applicable", 19)
        PtGridOptionView.CreateDataColumn("col.volatility.percent", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 12, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, "lbl.no.applicable", 34)
        PtGridOptionView.CreateDataColumn("col.skew.percent", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 14, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, "lbl.no.applicable", 0)
        'not show greeks other than delta and theta
        PtGridOptionView.CreateDataColumn("col.gamma", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 15, DevExpress.Utils.FormatType.None, "#.0000", -1, Nothing, Nothing, "lbl.no.applicable", 5)
        PtGridOptionView.CreateDataColumn("col.theta", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 16, DevExpress.Utils.FormatType.None, "#.0000", -1, Nothing, Nothing, "lbl.no.applicable", 0)
        PtGridOptionView.CreateDataColumn("col.vega", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 17, DevExpress.Utils.FormatType.None, "#.0000", -1, Nothing, Nothing, "lbl.no.applicable", 0)
        PtGridOptionView.CreateDataColumn("col.rho", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 18, DevExpress.Utils.FormatType.None, "#.0000", -1, Nothing, Nothing, "lbl.no.applicable", Nothing)
        PtGridOptionView.CreateDataColumn("col.psi", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 19, DevExpress.Utils.FormatType.None, "#.0000", -1, Nothing, Nothing, "lbl.no.applicable", Nothing)
        PtGridOptionView.CreateDataColumn("col.spread", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 21, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.applicable", Nothing)
        PtGridOptionView.CreateDataColumn("col.high.low.mid", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 20, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.applicable", 0)

        ' Source columns exist only for dealers. UpdateGrid and HoverRowCell fill them or react to
        ' them only through the same column checks.
        If Main.ptApplication.bridgeTrader.IsDealer Then
            PtGridOptionView.CreateDataColumn("col.bid.source", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 22, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, "lbl.no.applicable", Nothing)
            PtGridOptionView.CreateDataColumn("col.ask.source", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 23, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, "lbl.no.applicable", Nothing)
        End If

        ' Volatility columns are added for dealers or when prices are shown in volatility.
        ' UpdateGrid fills them from the first depth entry of each side.
        If Main.ptApplication.bridgeTrader.IsDealer Or Main.ptApplication.PriceInVol Then
            PtGridOptionView.CreateDataColumn("col.bid.vol", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 24, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, "lbl.no.applicable", Nothing)
            PtGridOptionView.CreateDataColumn("col.ask.vol", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 25, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, "lbl.no.applicable", Nothing)
        End If


        ' Layout must be built after every column is created and before the bands below can be
        ' looked up by name.
        PtGridOptionView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.Wrap)

        ' Rows are kept in ascending strike order. This is the order the at-the-money index and
        ' the scroll placement in MergedData assume.
        PtGridOptionView.SetSort("col.strike", DevExpress.Data.ColumnSortOrder.Ascending)
        ' These bands are created and filled but start hidden; the user can still show them.
        PtGridOptionView.Bands("col.gamma").Visible = False
        PtGridOptionView.Bands("col.vega").Visible = False
        PtGridOptionView.Bands("col.rho").Visible = False
        PtGridOptionView.Bands("col.psi").Visible = False
        PtGridOptionView.Bands("col.high.low.mid").Visible = False
        ' Hides the interest columns on the inherited quote grid above, which aren't shown on this
        ' form.
        PTQuoteGridView.Bands("col.int.long.percentage").Visible = False
        PTQuoteGridView.Bands("col.int.long.base.currency").Visible = False
        PTQuoteGridView.Bands("col.int.short.percentage").Visible = False
        PTQuoteGridView.Bands("col.int.short.base.currency").Visible = False

        ' The strike band stays pinned on the left while the user scrolls through the wide set of
        ' greek columns.
        PtGridOptionView.Bands("col.strike").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left

        ' Wires the context-menu alert item. The OnBeforeAddAlert handler below fills the alert
        ' from the row that was right-clicked.
        AddAlertMenuItem(PtGridOptionView, AddressOf AlertItem_Click)
    End Sub


    ''' <summary>
    ''' Keeps exactly one tab showing its selected text. It restores the unselected text on the
    ''' previously current tab and switches the current one.
    ''' </summary>
    Private Sub SetTitleOfSelectedExpiry()
        Dim currentIndex As Integer = Me.GetTabSelectedIndex(Me.TabControlExpiries)
        Dim selectedItem As PTListItem(Of ExpiryDisplay) = Me.GetSelectedListItem()
        Dim prevListItem As PTListItem(Of ExpiryDisplay) = Me.GetPreviousListItem()

        If selectedItem Is Nothing Then
            Exit Sub
        End If
        Dim ExpiryDisplay As ExpiryDisplay = selectedItem.valueObject

        If mCurrentCompanyPrices Is Nothing Then Exit Sub
        ' Compares list values rather than indexes, so after a rebuild at the same index only the
        ' current tab is retitled.
        If mPrevTabIndex >= 0 And (selectedItem.value <> prevListItem.value) Then
            Dim prevDisplay As ExpiryDisplay = prevListItem.valueObject
            SetTabText(mPrevTabIndex, prevDisplay.unselectedDisplay)
        End If

        ' The text is only set when it differs, which avoids a cross-thread Invoke on every price
        ' tick.
        If TabControlExpiries.TabPages(currentIndex).Text <> ExpiryDisplay.selectedDisplay Then
            SetTabText(currentIndex, ExpiryDisplay.selectedDisplay)
        End If

        ' Records the current index so the next call knows which tab to restore.
        mPrevTabIndex = currentIndex
    End Sub


    ''' <summary>
    ''' Entry point for price updates. It checks visibility and symbol, runs the base work, then
    ''' refreshes the cached prices, the tabs and the option grid in that order.
    ''' </summary>
    Protected Overrides Sub BackgroundWork(ByVal symbol As String, ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices, ByVal ClearBeforeMerge As Boolean, ByVal forceBestFit As Boolean)
        ' Hidden forms skip updates unless a best-fit refresh is forced.
        If forceBestFit = False Then
            If Not Me.Visible Then
                Exit Sub
            End If
        End If

        ' Row 0 of the quote grid holds the symbol this window shows. Updates are matched against
        ' it.
        Dim longname As String = TryCast(PTQuoteGridView.GetRowCellValue(PTQuoteGridView.GetRowHandle(0), "col.cross.rate"), String)

        If String.IsNullOrEmpty(longname) Then
            'not setup quote on this rowhandle
            Exit Sub
        End If

        ' With no price passed in, the current one is fetched and written back through ByRef for
        ' the caller. With a price passed in, it must belong to this window's symbol, or the
        ' update is ignored.
        If companyPrice Is Nothing Then
            companyPrice = Main.ptApplication.GetCurrentPrice(longname)
            If companyPrice Is Nothing Then
                Exit Sub
            End If

        Else
            If longname <> companyPrice.Prices.SymbolLongName Then
                Exit Sub
            End If

        End If

        ' CanContinuePriceUpdate is checked before each stage, so an update can stop between the
        ' base work, the price caching and the grid refresh.
        If CanContinuePriceUpdate() Then
            MyBase.BackgroundWork(symbol, companyPrice, ClearBeforeMerge, forceBestFit)
        End If


        Try

            If CanContinuePriceUpdate() Then
                mCurrentPrice = companyPrice.Prices
                mCurrentCompanyPrices = companyPrice
            End If

            ' Tabs are only rebuilt when the symbol changes. Ordinary price ticks reuse the
            ' existing tabs and keep the user's selection.
            If longname <> prevLongName Then
                'this is different from the one we have tabs for, so we need to create the tabs
                prevLongName = longname
                CreateTabPages(longname)
            End If

            ' The grid refresh uses the prices cached just above and the expiry of the selected
            ' tab.
            If CanContinuePriceUpdate() Then
                UpdateGrid(forceBestFit, ClearBeforeMerge)

            End If

        Catch ex As Exception
            ' Errors are logged only while the application is running and this form isn't closing,
            ' so shutdown races stay silent.
            If Main.ptApplication.running And Not mClosing Then mMsgBox.LogErrorMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sets a tab's text, re-posting itself through Invoke when called off the UI thread. The
    ''' top-level control is used when present, the tab control otherwise.
    ''' </summary>
    Private Sub SetTabText(ByVal intTabIndex As Integer, ByVal strText As String)
        If Me.TabControlExpiries.InvokeRequired Then
            Dim d As New SetTabTextDelegate(AddressOf SetTabText)
            If Me.TopLevelControl IsNot Nothing Then
                Me.TopLevelControl.Invoke(d, New Object() {intTabIndex, strText})
            Else
                Me.TabControlExpiries.Invoke(d, New Object() {intTabIndex, strText})
            End If
        Else
            TabControlExpiries.TabPages(intTabIndex).Text = strText
        End If
    End Sub

    ''' <summary>
    ''' Builds the dealer depth tooltip as a tab-separated text table, with bid columns, a "|"
    ''' divider and ask columns. For non-dealers it returns an empty string.
    ''' </summary>
    Private Function CreateDepthString(ByRef optionQuoteRow As IOptionQuote) As String

        Dim sb As New System.Text.StringBuilder
        ' The row is cast to COptionQuote to reach per-feed depth lists, which are only read for
        ' dealers.
        If Main.ptApplication.bridgeTrader.IsDealer Then
            Dim bidDepths As List(Of COptionQuote.accountOptionDataCache) = CType(optionQuoteRow, COptionQuote).OptionDepth(PriceValueTypes.RequestedPriceBidType)
            Dim askDepths As List(Of COptionQuote.accountOptionDataCache) = CType(optionQuoteRow, COptionQuote).OptionDepth(PriceValueTypes.RequestedPriceaskType)
            Dim numberDecimalPlaces As Integer = ApplicationModel.GetSymbolDecimalPlaces(mCurrentCompanyPrices.Prices.Symbol)
            Dim maxNumberItems As Integer = 0

            ' The table has as many rows as the longer side. With 3 bid entries and 1 ask entry
            ' there are three rows, and rows 2 and 3 have a blank ask side.
            If bidDepths.Count > askDepths.Count Then
                maxNumberItems = bidDepths.Count
            Else
                maxNumberItems = askDepths.Count
            End If

            ' Header row. Its tab runs are meant to line up with the padding used for a missing
            ' side below.
            sb.Append("Src " & vbTab & vbTab & "BidPips" & vbTab & vbTab & "BidVol" & vbTab & "|  " & "AskVol" & vbTab & vbTab & "AskPips" & vbTab & vbTab & "Src" & vbCrLf)
            For i As Integer = 0 To maxNumberItems - 1
                Dim b As COptionQuote.accountOptionDataCache = If(i < bidDepths.Count, bidDepths.Item(i), Nothing)
                Dim a As COptionQuote.accountOptionDataCache = If(i < askDepths.Count, askDepths.Item(i), Nothing)

                ' A missing bid is padded with tabs up to the "|" divider, so the ask values still
                ' fall under the ask headings.
                If b Is Nothing Then
                    sb.Append(vbTab & vbTab & vbTab & vbTab & "|" & vbTab)
                Else
                    ' The feed short name leads the bid side. A status text is appended after "*",
                    ' taking the place of the extra tab used when there is no status.
                    sb.Append(b.feedInfoUsed.ShortName)
                    If Not String.IsNullOrEmpty(b.StatusText) Then
                        sb.Append("*" & b.StatusText)
                    Else
                        sb.Append(vbTab)
                    End If
                    sb.Append(vbTab & ProTrader.Utilities.Format.FormatValueWithDecimals(b.value.Raw, numberDecimalPlaces) & vbTab & vbTab & Format(b.volatility.Trader, "0.00 %") & vbTab & "|  ")
                End If

                If a Is Nothing Then
                    sb.Append(vbTab & vbTab & vbTab & vbTab)
                Else
                    ' The ask side mirrors the bid side: volatility, then price, then source, with
                    ' any status after "*".
                    sb.Append(Format(a.volatility.Trader, "0.00 %") & "  " & vbTab & ProTrader.Utilities.Format.FormatValueWithDecimals(a.value.Raw, numberDecimalPlaces))
                    If Not String.IsNullOrEmpty(a.StatusText) Then
                        sb.Append(vbTab & "   " & a.feedInfoUsed.ShortName & "*" & a.StatusText)
                    Else
                        sb.Append(vbTab & vbTab & a.feedInfoUsed.ShortName)
                    End If
                End If
                sb.Append(vbCrLf)
            Next

        End If

        ' Returns an empty string for non-dealers. HoverRowCell only calls this for dealers
        ' anyway.
        Return sb.ToString

    End Function


    ''' <summary>
    ''' Maps the selected tab index back to the ExpiryDisplay list item. It fetches the expiry list
    ''' again and indexes it by tab position, which only works while the tabs were built from the
    ''' same list.
    ''' </summary>
    Protected Function GetSelectedListItem() As PTListItem(Of ExpiryDisplay)
        Dim itm As PTListItem(Of ExpiryDisplay) = Nothing
        Try
            Dim TabSelectedIndex As Integer = Me.GetTabSelectedIndex(Me.TabControlExpiries)
            ' Returns Nothing with no selected tab or no cached prices. Callers such as UpdateGrid
            ' and Title treat that as "nothing to show".
            If TabSelectedIndex < 0 Or mCurrentPrice Is Nothing Or mCurrentCompanyPrices Is Nothing Then
                Return Nothing
            End If
            ' The symbol is read from the quote grid's row 0 display text. An empty string means
            ' no symbol has been set yet.
            Dim symbolName As String = PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate")
            If symbolName = "" Then
                Return Nothing
            End If
            Dim sn As String = Models.Application.ApplicationModel.SymbolShortName(symbolName)
            If sn Is Nothing Then
                Return Nothing
            End If

            ' Uses the same list source as CreateTabPages, so index N here is the item that built
            ' tab N.
            If TypeOf Me Is PTFormHistoricalOptionQuotes Then
                itm = Main.ptApplication.GetSymbolExpiries(Me.mCurrentCompanyPrices)(TabSelectedIndex)
            Else
                itm = Main.ptApplication.ExpiryList(sn)(TabSelectedIndex)
            End If
        Catch ex As Exception
            ' Any lookup failure, such as an index past the end of a shorter list, is logged and
            ' Nothing is returned.
            mMsgBox.LogErrorMsg(ex)
        End Try
        Return itm

    End Function

    ''' <summary>
    ''' Same lookup as GetSelectedListItem but at mPrevTabIndex. It has no Try, so a failed lookup
    ''' throws to the caller.
    ''' </summary>
    Protected Function GetPreviousListItem() As PTListItem(Of ExpiryDisplay)

        Dim TabSelectedIndex As Integer = Me.GetTabSelectedIndex(Me.TabControlExpiries)
        If TabSelectedIndex < 0 Or mCurrentPrice Is Nothing Or mCurrentCompanyPrices Is Nothing Then
            Return Nothing
        End If
        Dim symbolName As String = PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate")
        If symbolName = "" Then
            Return Nothing
        End If
        Dim sn As String = ApplicationModel.SymbolShortName(symbolName)
        If sn Is Nothing Then
            Return Nothing
        End If
        Dim itm As PTListItem(Of ExpiryDisplay)
        ' Indexing uses mPrevTabIndex, the tab last given its selected text.
        If TypeOf Me Is PTFormHistoricalOptionQuotes Then
            itm = Main.ptApplication.GetSymbolExpiries(Me.mCurrentCompanyPrices)(Me.mPrevTabIndex)
        Else
            itm = Main.ptApplication.ExpiryList(sn)(Me.mPrevTabIndex)
        End If

        Return itm
    End Function


    ''' <summary>
    ''' Builds a merge batch for the selected expiry and call/put choice, then applies it only if no
    ''' newer request has started. Afterwards it retitles the tab and the window.
    ''' </summary>
    Private Sub UpdateGrid(ByVal forceBestFit As Boolean, ByVal ClearBeforeMerge As Boolean)
        Try
            Dim itm As PTListItem(Of ExpiryDisplay) = GetSelectedListItem()
            ' Without a selected expiry or cached prices there is nothing to query, and the grid
            ' is left as it is.
            If itm Is Nothing Or mCurrentPrice Is Nothing Or mCurrentCompanyPrices Is Nothing Then
                Exit Sub
            End If
            Dim expiryItem As ExpiryDisplay = itm.valueObject

            Dim mOptionType As FxBPricesInterfaces.fxbOptionType
            ' Option type comes only from the Calls button. Puts is everything else, which matches
            ' both radio click handlers sharing one routine.
            If Me.RadioButtonCalls.Checked Then
                mOptionType = fxbOptionType.fxbCall
            Else
                mOptionType = fxbOptionType.fxbPut
            End If
            Dim newGUID1 As Guid = Guid.Empty
            ' Snapshot of the request GUID taken under the lock. It is compared again before
            ' merging, so results computed for an older tab or call/put choice are thrown away.
            SyncLock mSyncRoot
                newGUID1 = New Guid(mParametersGUID.ToString)
            End SyncLock

            Dim qr As IOptionQuoteRange
            ' Live data uses the current range for the tenor. Historical data asks the option row
            ' for a range at GetRequestedDate, which subclasses can override.
            If Not Me.mIsHistoricalData Then
                qr = PricesDataProvider.CurrentOptionQuoteRange(mOptionType, itm.valueObject.tenor, mCurrentCompanyPrices)
            Else
                qr = PricesDataProvider.CurrentPTOptionQuoteRow(itm.valueObject.tenor, mCurrentCompanyPrices).newUpdatedOptionQuoteRange(mOptionType, mIsHistoricalData, GetRequestedDate)
            End If
            Dim bulkData As New List(Of PTGridDEView.bulkMatchUpdateData)
            ' Created on first use. The copy below is what the strikes of the new range are
            ' subtracted from.
            If mShownStrikes Is Nothing Then mShownStrikes = New List(Of Double)
            ' Example: if 1.10, 1.20 and 1.30 were shown and the new range has 1.20, 1.30 and
            ' 1.40, only 1.10 is left in this copy after the loop.
            Dim existingShownStrikes As List(Of Double) = mShownStrikes.ToList
            'track what was there before, so we will release any that dissapeared.

            mShownStrikes.Clear()
            Dim longName As String = mCurrentPrice.SymbolLongName
            Dim strikePrecision As Integer = ApplicationModel.GetStrikeDecimalPlaces(longName, qr)
            ' The quote range is indexed from 1 up to Count.
            For j As Integer = 1 To qr.Count()
                Dim optionRow As IOptionQuote = qr.Item(j)
                Dim kr1 As New PTGridRow
                Dim qr1 As New PTGridRow
                kr1("col.strike") = optionRow.StrikePrice
                mShownStrikes.Add(optionRow.StrikePrice)

                ' A strike that is still present is taken out of the leftover set, so only strikes
                ' that disappeared remain.
                If existingShownStrikes.Contains(optionRow.StrikePrice) Then
                    existingShownStrikes.Remove(optionRow.StrikePrice)
                End If


                qr1("col.cross.rate") = longName
                qr1("optionquote") = optionRow
                ' The strike decimal places are the same for every row of the range. The
                ' col.strike formatter reads them from this hidden column.
                qr1("strike_precision") = strikePrecision
                Dim rstatus As PriceDataStatus

                ' Anything that throws while reading this row's data marks it as not live instead
                ' of aborting the whole batch.
                Try
                    qr1("col.bid") = optionRow.PriceData(PriceValueTypes.RequestedPriceBidType)
                    qr1("col.status") = optionRow.Status
                    rstatus = optionRow.Status
                    ' Only live rows get the full set of fields. Other rows keep just strike,
                    ' symbol, quote, precision, status and bid, and then have bid and ask cleared
                    ' below.
                    If rstatus = PriceDataStatus.PriceDataStatusLive Then
                        ' Each optional field is written only when the view's Item check for that
                        ' column passes. The dealer and volatility columns are only created under
                        ' the conditions in CreateOptionGridColumns.
                        If PtGridOptionView.Item("col.ask") Then
                            qr1("col.ask") = optionRow.PriceData(PriceValueTypes.RequestedPriceaskType)
                        End If

                        If PtGridOptionView.Item("col.high") Then
                            qr1("col.high") = optionRow.PriceData(PriceValueTypes.RequestedPriceHighType)
                        End If

                        If PtGridOptionView.Item("col.low") Then
                            qr1("col.low") = optionRow.PriceData(PriceValueTypes.RequestedPriceLowType)
                        End If

                        If PtGridOptionView.Item("col.open") Then
                            qr1("col.open") = optionRow.PriceData(PriceValueTypes.RequestedPriceOpenType)
                        End If

                        If PtGridOptionView.Item("col.last") Then
                            qr1("col.last") = optionRow.PriceData(PriceValueTypes.RequestedPriceLastType)
                        End If


                        If PtGridOptionView.Item("col.bid.source") Then
                            qr1("col.bid.source") = CType(optionRow, COptionQuote).SettingsFeedInfoUsed(PriceValueTypes.RequestedPriceBidType).ShortName
                        End If
                        If PtGridOptionView.Item("col.ask.source") Then
                            qr1("col.ask.source") = CType(optionRow, COptionQuote).SettingsFeedInfoUsed(PriceValueTypes.RequestedPriceaskType).ShortName
                        End If

                        If PtGridOptionView.Item("col.bid.vol") Then
                            ' Reads the first depth entry. If the depth list is empty this throws,
                            ' and the Catch below turns the row into a non-live row.
                            qr1("col.bid.vol") = Format(CType(optionRow, COptionQuote).OptionDepth(PriceValueTypes.RequestedPriceBidType).Item(0).volatility.Trader, "0.00 %")
                        End If
                        If PtGridOptionView.Item("col.ask.vol") Then
                            qr1("col.ask.vol") = Format(CType(optionRow, COptionQuote).OptionDepth(PriceValueTypes.RequestedPriceaskType).Item(0).volatility.Trader, "0.00 %")
                        End If

                        If PtGridOptionView.Item("col.chg") Then
                            qr1("col.chg") = optionRow.CalcData(CalcValueTypes.FXBPricesFacadeNET_CHANGE)
                        End If

                        If PtGridOptionView.Item("col.prob.percentage") Then
                            qr1("col.prob.percentage") = Format(optionRow.OptionCalcData(OptionCalcValueTypes.FXBPricesFacadeProbPercentage), "0.00 %")
                        End If

                        If PtGridOptionView.Item("col.range") Then
                            qr1("col.range") = optionRow.CalcData(CalcValueTypes.FXBPricesFacadeRANGE_CHANGE)
                        End If

                        If PtGridOptionView.Item("col.delta") Then
                            qr1("col.delta") = optionRow.GreekData(GreekValueTypes.FxBPricesFacadeQuoteDELTA)
                        End If

                        If PtGridOptionView.Item("col.theta") Then
                            qr1("col.theta") = optionRow.GreekData(GreekValueTypes.FxBPricesFacadeQuoteTHETA)
                        End If

                        If PtGridOptionView.Item("col.gamma") Then
                            qr1("col.gamma") = optionRow.GreekData(GreekValueTypes.FxBPricesFacadeQuoteGAMMA)
                        End If

                        If PtGridOptionView.Item("col.psi") Then
                            qr1("col.psi") = optionRow.GreekData(GreekValueTypes.FxBPricesFacadeQuotePSI)
                        End If

                        If PtGridOptionView.Item("col.rho") Then
                            qr1("col.rho") = optionRow.GreekData(GreekValueTypes.FxBPricesFacadeQuoteRHO)
                        End If

                        If PtGridOptionView.Item("col.vega") Then
                            qr1("col.vega") = optionRow.GreekData(GreekValueTypes.FxBPricesFacadeQuoteVEGA)
                        End If

                        If PtGridOptionView.Item("col.volatility.percent") Then
                            qr1("col.volatility.percent") = Format(optionRow.OptionCalcData(OptionCalcValueTypes.FXBPricesFacadeVolPercentage), "0.00 %")
                        End If

                        If PtGridOptionView.Item("col.skew.percent") Then
                            qr1("col.skew.percent") = Format(optionRow.OptionCalcData(OptionCalcValueTypes.FXBPricesFacadeSkewPercentage), "0.00 %")
                        End If

                        If PtGridOptionView.Item("col.percent.chg") Then
                            qr1("col.percent.chg") = Format(optionRow.CalcData(CalcValueTypes.FXBPricesFacadeNET_CHANGED_PRECENTAGE), "0.00 %")
                        End If

                        If PtGridOptionView.Item("col.spread") Then
                            qr1("col.spread") = optionRow.CalcData(CalcValueTypes.FXBPricesFacadeQuoteQuoteBIDASKSPREAD)
                        End If

                        If PtGridOptionView.Item("col.high.low.mid") Then
                            qr1("col.high.low.mid") = optionRow.CalcData(CalcValueTypes.FXBPricesFacadeQuoteQuoteLOWHIGHMID)
                        End If
                    End If
                Catch ex As Exception
                    ' Marking the row as not live clears its bid and ask just below and stops
                    ' LinkCellClicked from opening orders on it.
                    qr1("col.status") = PriceDataStatus.PriceDataStatusNone
                    'this option series does not exist
                End Try
                ' Bid and ask are blanked for every non-live row, so a stale or missing series
                ' never shows a price that could be clicked.
                If CType(qr1("col.status").Value, PriceDataStatus) <> PriceDataStatus.PriceDataStatusLive Then
                    qr1("col.bid") = Nothing
                    qr1("col.ask") = Nothing
                End If

                ' Each entry is keyed by the strike row, so MergeData matches it to the existing
                ' row for that strike and updates it in place.
                bulkData.Add(New PTGridDEView.bulkMatchUpdateData(kr1, qr1, kr1))

            Next

            'can reuse these rows, as we are just removing the existing strikes
            For Each extraStrike In existingShownStrikes

                ' Leftover strikes are sent as entries carrying only the strike key.
                Dim r As New PTGridRow
                r("col.strike") = extraStrike
                bulkData.Add(New PTGridDEView.bulkMatchUpdateData(r))

            Next


            ' The GUID check and the merge happen under the same lock that handlers use to issue
            ' new GUIDs, so no new request can slip in between them.
            SyncLock mSyncRoot
                'make sureTHis is the most recent thread started to update THsi window
                If newGUID1.Equals(mParametersGUID) Then
                    ' Only a tab or call/put change asks for a clear. Plain price ticks merge into
                    ' the existing rows.
                    If ClearBeforeMerge Then PtGridOptionView.DataClear()
                    ' The ATM index is stored with the merge that produced it, so drawing and
                    ' scrolling always use the index of the rows actually shown.
                    mAtTheMoneyRow = qr.AtTheMoneyIndex
                    PtGridOptionView.MergeData(bulkData, forceBestFit)
                End If
            End SyncLock

            ' Titles are refreshed even when the batch was discarded, because they depend only on
            ' the selected tab and cached prices.
            SetTitleOfSelectedExpiry()
            SetWindowTitle()
            ' Best-fit is applied to the quote grid when forced.
            If forceBestFit Then PTQuoteGridView.BestFitColumns(True)
        Catch ex As Exception
            If Main.ptApplication.running And Not mClosing Then mMsgBox.LogErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reapplies the workspace styles. The selected tab gets the selected-tab font and every other
    ''' tab the unselected font.
    ''' </summary>
    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        PtGridOptionView.Style = Main.workspace.styles.grid
        Dim indCount As Integer
        For indCount = 0 To TabControlExpiries.TabPages.Count - 1
            If TabControlExpiries.SelectedTabPageIndex = indCount Then
                TabControlExpiries.TabPages(indCount).Font = Main.workspace.styles.tabStyle.fontSelectedTab.ToFont
            Else
                TabControlExpiries.TabPages(indCount).Font = Main.workspace.styles.tabStyle.fontUnselectedTab.ToFont
            End If
        Next
        TabControlExpiries.Refresh()
    End Sub

    ''' <summary>
    ''' The selected expiry as a tenor string, read from the selected page's Tag. It is empty when
    ''' no tab is selected.
    ''' </summary>
    Public Property selectedExpiry() As String
        Get
            Dim str As String
            If TabControlExpiries.SelectedTabPageIndex < 0 Then
                str = ""
            Else
                str = CType(TabControlExpiries.SelectedTabPage.Tag, ExpiryDisplay).tenor
            End If
            Return str

        End Get
        Set(ByVal value As String)
            ' When set before any price update has arrived, this tries to load prices for row 0's
            ' symbol and build the tabs, so a restored tenor can be matched. Failures are ignored
            ' and matching continues on whatever tabs exist.
            If mCurrentCompanyPrices Is Nothing Then
                Try
                    mCurrentCompanyPrices = Main.ptApplication.GetCurrentPrice(PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate"))
                    CreateTabPages()
                Catch ex As Exception
                End Try
            End If
            ' An empty tenor selects the first tab.
            If value = "" Then
                TabControlExpiries.SelectedTabPageIndex = 0
            End If
            Dim indCount As Integer
            ' Tabs are matched by Name, which CreateTabPages sets to the tenor. The first match
            ' wins.
            For indCount = 0 To TabControlExpiries.TabPages.Count - 1
                If TabControlExpiries.TabPages(indCount).Name = value Then
                    TabControlExpiries.SelectedTabPageIndex = indCount
                    Exit Property
                End If
            Next
            ' An unknown tenor falls back to the first tab.
            TabControlExpiries.SelectedTabPageIndex = 0
        End Set
    End Property

    ''' <summary>
    ''' Reloads the grid for the newly selected expiry. It records the scroll offset, issues a new
    ''' request GUID and asks for a clearing update.
    ''' </summary>
    Private Sub TabControlExpiries_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControlExpiries.SelectedPageChanged
        If DesignMode Then
            Exit Sub
        End If
        Try
            Dim SelectedIndex As Integer = Me.GetTabSelectedIndex(Me.TabControlExpiries)
            If SelectedIndex < 0 Then
                Exit Sub
            End If
            If mCurrentCompanyPrices Is Nothing Then
                Exit Sub
            End If

            ' The wait cursor is skipped while a workspace group is loading. It is reset to the
            ' default in the MergedData handler or on error.
            If Not groupIsLoading Then
                Me.Cursor = Cursors.WaitCursor
            End If

            SyncLock mSyncRoot
                ' Example: with the at-the-money row at 20 and the top visible row at 15 this
                ' stores 5. MergedData then places the new at-the-money row 5 rows below the top.
                mRowFromATM = mAtTheMoneyRow - PtGridOptionView.TopRowIndex
                ' The new GUID makes any UpdateGrid still running for the old expiry skip its
                ' merge.
                mParametersGUID = Guid.NewGuid
                If mShown Then
                    ' Only forms that have been shown reload here, with a clear before merge and
                    ' no forced best-fit.
                    UpdateData(mCurrentCompanyPrices.Prices.SymbolLongName, mCurrentCompanyPrices, True, False)
                End If
            End SyncLock
            ' The selected expiry is part of the workspace state, so the workspace is told it
            ' changed.
            NotifyWorkspaceChanged()
        Catch ex As Exception
            ' The cursor is restored here because MergedData will not fire when the update failed.
            Me.Cursor = Cursors.Default
            ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' Handles both the Calls and Puts buttons. It keeps the scroll offset, issues a new GUID and
    ''' reloads with a clear, just like a tab change.
    ''' </summary>
    Private Sub RadioButtonCalls_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonCalls.Click
        Try
            If mClosing Then
                Exit Sub
            End If

            ' The cursor is reset to the default in MergedData after the merge, or immediately on
            ' early exit or error.
            Me.Cursor = Cursors.WaitCursor

            If mCurrentCompanyPrices Is Nothing Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If

            ' Captured before the reload, so the at-the-money row stays at the same height in the
            ' view when switching between calls and puts.
            mRowFromATM = mAtTheMoneyRow - PtGridOptionView.TopRowIndex

            SyncLock mSyncRoot
                ' Unlike the tab handler, this reloads even if the form hasn't been shown yet.
                mParametersGUID = Guid.NewGuid
                UpdateData(mCurrentCompanyPrices.Prices.SymbolLongName, mCurrentCompanyPrices, True, False)
            End SyncLock

            NotifyWorkspaceChanged()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' UpdateGrid reads the button states itself, so Puts just reuses the Calls routine.
    ''' </summary>
    Private Sub RadioButtonPuts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonPuts.Click
        RadioButtonCalls_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Supplies cell tooltips. Dealers hovering source or volatility cells see the depth table, and
    ''' anyone hovering bid or ask sees the option quote tooltip.
    ''' </summary>
    Private Sub PtGridOptionView_HoverRowCell(ByVal sender As Object, ByVal e As PTGridDEBandedGridViewBase.hoverRowCellArgs) Handles PtGridOptionView.HoverRowCell
        Try
            If mCurrentCompanyPrices IsNot Nothing Then
                ' The dealer check comes first, so for dealers the source and volatility columns
                ' never reach the bid/ask branch.
                If Main.ptApplication.bridgeTrader.IsDealer AndAlso (e.Column.FieldName = "col.bid.source" Or e.Column.FieldName = "col.ask.source" _
                    Or e.Column.FieldName = "col.bid.vol" Or e.Column.FieldName = "col.ask.vol") Then
                    Dim mXPP As IOptionQuote = TryCast(Me.PtGridOptionView.GetRowCellValue(e.rowHandle, "optionquote"), IOptionQuote)
                    If mXPP IsNot Nothing Then
                        e.tooltipText = CreateDepthString(mXPP)
                    End If
                ElseIf e.Column.FieldName = "col.bid" OrElse e.Column.FieldName = "col.ask" Then
                    ' Ask cells get the buy-and-sell indicator and bid cells the sell-only
                    ' indicator, passed to the shared tooltip builder.
                    Dim bridgeTraderBuyIndicator As BridgeTraderInterfaces.BridgeTraderBuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.BridgeTraderBuySell
                    If e.Column.FieldName = "col.bid" Then
                        bridgeTraderBuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.BridgeTraderSellOnly
                    End If
                    'should not ever be an issue, but just in case, exit out on errors.

                    Dim mXPP As IOptionQuote = TryCast(Me.PtGridOptionView.GetRowCellValue(e.rowHandle, "optionquote"), IOptionQuote)
                    If mXPP IsNot Nothing Then
                        Dim numberDecimalPlaces As Integer = ApplicationModel.GetSymbolDecimalPlaces(mCurrentCompanyPrices.Prices.Symbol)

                        ' Prices in the tooltip use the underlying symbol's decimal places, not
                        ' the strike precision.
                        e.tooltipText = ApplicationModel.FinancialDataOptionsTooltipInstance.GetOptionQuoteToolTip(mXPP, bridgeTraderBuyIndicator, numberDecimalPlaces)
                    End If
                End If

            End If
        Catch ex As Exception
            ' Tooltip errors are only logged as warnings, so a bad row never interrupts mouse
            ' movement over the grid.
            ApplicationModel.Logger.WriteToLog("Error creating tooltip " & ex.Message, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Warning)

        End Try
    End Sub

    ''' <summary>
    ''' Opens an order form from a clicked link cell. This needs trading to be allowed on the form
    ''' and for the user, a symbol on the row, and a live row.
    ''' </summary>
    Private Sub PtGridOptionView_LinkCellClicked(ByVal sender As Object, ByVal e As LinkCellEventArgs) Handles PtGridOptionView.LinkCellClicked
        If mTradingIsAllowed Then
            If PTUser.currentUser.AllowOptionTrading Then
                Dim longName As String = TryCast(Me.PtGridOptionView.GetRowCellValue(e.rowHandle, "col.cross.rate"), String)
                If Not String.IsNullOrEmpty(longName) Then
                    ' The hidden status column decides, so rows that UpdateGrid marked non-live
                    ' cannot start an order.
                    If CType(Me.PtGridOptionView.GetRowCellValue(e.rowHandle, "col.status"), PriceDataStatus) = PriceDataStatus.PriceDataStatusLive Then
                        Dim spotName As String = ApplicationModel.SymbolShortName(longName)
                        Dim mOptionType As FxBPricesInterfaces.fxbOptionType
                        If Me.RadioButtonCalls.Checked Then
                            mOptionType = fxbOptionType.fxbCall
                        Else
                            mOptionType = fxbOptionType.fxbPut
                        End If
                        Dim op As PTOrderOperationType
                        ' Clicking ask means buy and clicking bid means sell. Any other link
                        ' column opens the form as a strangle.
                        If e.col.FieldName = "col.ask" Then
                            op = PTOrderOperationType.PTOrderOpBuy
                        ElseIf e.col.FieldName = "col.bid" Then
                            op = PTOrderOperationType.PTOrderOpSell
                        Else
                            op = PTOrderOperationType.PTOrderOpStrangle
                        End If


                        ' The strike is converted from its cell text to a Double before being sent
                        ' to the order form.
                        Dim strike As Double = ProTrader.Utilities.Conversion.StrToDouble(Me.PtGridOptionView.GetRowCellValue(e.rowHandle, "col.strike").ToString)
                        Dim orderForm As IOrderForm = mainForm.GetOrderForm
                        ' The expiry is passed as the selected tab's tenor through selectedExpiry,
                        ' and the option type comes from the Calls/Puts buttons.
                        orderForm.InitializeForm(op, spotName, 0, Nothing, mOptionType, strike, selectedExpiry)

                        orderForm.DisplayForm()
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' On every invalidation, recolors the pages: the focused page gets the selected-tab style and
    ''' the others the unselected style.
    ''' </summary>
    Private Sub TabControlExpiries_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs) Handles TabControlExpiries.Invalidated
        If DesignMode Then
            Exit Sub
        End If
        For Each TabPage As DevExpress.XtraTab.XtraTabPage In TabControlExpiries.TabPages
            If TabPage.Focused Then
                TabPage.BackColor = Main.workspace.styles.tabStyle.backColorSelectedTab.ToColor
                TabPage.ForeColor = Main.workspace.styles.tabStyle.fontSelectedTab.foreColor.ToColor
                TabPage.Font = Main.workspace.styles.tabStyle.fontSelectedTab.ToFont
            Else
                TabPage.BackColor = Main.workspace.styles.tabStyle.backColorUnselectedTab.ToColor
                TabPage.ForeColor = Main.workspace.styles.tabStyle.fontUnselectedTab.foreColor.ToColor
                TabPage.Font = Main.workspace.styles.tabStyle.fontUnselectedTab.ToFont
            End If
            ' Mirrors the selected page's text onto the tab control itself. This runs once per
            ' page, always with the same text.
            If TabControlExpiries.SelectedTabPageIndex >= 0 Then
                TabControlExpiries.Text = TabControlExpiries.TabPages(TabControlExpiries.SelectedTabPageIndex).Text
            End If
        Next
    End Sub

    ''' <summary>
    ''' Date used for historical option ranges in UpdateGrid. By default it is the server time;
    ''' subclasses can override it.
    ''' </summary>
    Protected Overridable Function GetRequestedDate() As Date
        Return Main.ptApplication.GetServerTime
    End Function

    ''' <summary>
    ''' Language change: the tabs are rebuilt first so their display texts are refreshed, then the
    ''' current tab is retitled, then the button labels and base texts are updated.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        CreateTabPages()
        SetTitleOfSelectedExpiry()
        RadioButtonCalls.Text = mStrings.GetValue("lbl.calls")
        RadioButtonPuts.Text = mStrings.GetValue("lbl.puts")
        MyBase.UpdateLanguage()
    End Sub

    Private Sub PTFormOptionQuotes_OnBeforeAddAlert(ByVal sender As Object, ByRef alert As PTPriceAlert) Handles Me.OnBeforeAddAlert
        'make sure this is for the grid which was right clicked
        If Me.PtGridOptionView.ContextMenu.Equals(CType(sender, MenuItem).Parent) Then
            ' Integer.MinValue means the menu wasn't opened over a row, and the alert is left
            ' untouched.
            If PtGridOptionView.MenuShownForRowHandle <> Integer.MinValue Then
                Dim price As Double
                ' The focused column decides the side: ask gives a buy alert at the ask price, and
                ' anything else gives a sell alert at the bid.
                Dim ask As Boolean = (PtGridOptionView.FocusedColumn.FieldName = "col.ask")
                Dim strike As Double = CType(PtGridOptionView.GetRowCellValue(PtGridOptionView.MenuShownForRowHandle, "col.strike"), Double)
                Try
                    If ask Then
                        price = CType(PtGridOptionView.GetRowCellValue(PtGridOptionView.MenuShownForRowHandle, "col.ask"), Double)
                    Else
                        price = CType(PtGridOptionView.GetRowCellValue(PtGridOptionView.MenuShownForRowHandle, "col.bid"), Double)
                    End If
                Catch e As Exception
                    ' A blank or non-numeric price (non-live rows have bid and ask cleared) gives
                    ' an alert with price 0 instead of an error.
                    price = 0
                End Try
                With alert
                    .productLongName = TryCast(PtGridOptionView.GetRowCellValue(PtGridOptionView.MenuShownForRowHandle, "col.cross.rate"), String)
                    .productShortName = ApplicationModel.SymbolShortName(.productLongName)
                    .isCash = False
                    ' The option side comes from the Puts button and the expiry from the selected
                    ' tab's tenor. Both reflect what is on screen, not stored row data.
                    .isPut = RadioButtonPuts.Checked
                    .strike = strike
                    .isBuy = ask
                    .price = price
                    If mCurrentCompanyPrices IsNot Nothing Then
                        ' The tenor is resolved to a real expiration date through the price
                        ' settings at the server date and time. Without cached prices the expiry
                        ' stays as it was.
                        .expiry = mCurrentCompanyPrices.Settings.PricesSettings(selectedExpiry, Main.ptApplication.bridgeTrader.ServerDateTime).ExpirationDate
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the base grid and then the option grid's data.
    ''' </summary>
    Protected Overrides Sub ClearGrid()
        MyBase.ClearGrid()
        PtGridOptionView.DataClear(False)
    End Sub

    ''' <summary>
    ''' A price configuration change reuses the cached prices and selected expiry, without clearing
    ''' or best-fit.
    ''' </summary>
    Protected Overrides Sub PriceConfigChange()
        UpdateGrid(False, False)
    End Sub


    ''' <summary>
    ''' Bolds the at-the-money rows and the strike column, and gives the at-the-money rows their own
    ''' text color.
    ''' </summary>
    Private Sub PtGridOptionView_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles PtGridOptionView.CustomDrawCell
        ' The rows with handles one below and equal to mAtTheMoneyRow are highlighted. With
        ' mAtTheMoneyRow 5, row handles 4 and 5 are drawn bold.
        If e.RowHandle + 1 = mAtTheMoneyRow Or e.RowHandle + 1 = mAtTheMoneyRow + 1 Then
            e.Appearance.Font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Bold)
            ' Bid and ask keep a higher or lower color if they have one. They only take the ATM
            ' color when still in the plain row color, and all other columns always take it.
            If (e.Column.FieldName <> "col.bid" AndAlso e.Column.FieldName <> "col.ask") OrElse e.Appearance.ForeColor = Main.workspace.styles.grid.fontRow.foreColor Then
                e.Appearance.ForeColor = Main.workspace.styles.grid.ATMRowColor.ToColor
            End If
        End If
        ' Strike cells are always bold, whatever the row.
        If e.Column.FieldName = "col.strike" Then
            e.Appearance.Font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Bold)
        End If

    End Sub

    ''' <summary>
    ''' After each merge, places the scroll position around the at-the-money row and restores the
    ''' default cursor.
    ''' </summary>
    Private Sub PtGridOptionView_MergedData(ByVal sender As Object, ByVal e As PTGridDEView.mergedDataEventArgs) Handles PtGridOptionView.MergedData
        ' Runs only when the base asked for centering or a tab or call/put change stored an
        ' offset. Ordinary price merges leave the user's scroll alone.
        If Me.mCenterATMRows OrElse Not Me.mRowFromATM Is Nothing Then
            Dim rowTo As Integer = -1
            SyncLock mSyncRoot
                ' Centering takes priority over a stored offset. Both requests are cleared under
                ' the lock so each one is used for exactly one merge.
                If Me.mCenterATMRows OrElse Not mRowFromATM.HasValue Then
                    rowTo = -1
                ElseIf mRowFromATM.HasValue Then
                    ' Example: with a stored offset of 5 and a new at-the-money row of 30, the top
                    ' row becomes 25.
                    rowTo = Me.mAtTheMoneyRow - Me.mRowFromATM
                End If
                mCenterATMRows = False
                mRowFromATM = Nothing
            End SyncLock
            If rowTo = -1 Then
                ' Centering example: 10 visible rows gives 5; with the at-the-money row at 12 the
                ' top row becomes 12 - 5 + 1 = 8.
                rowTo = Round(PtGridOptionDE.VisibleRowsCount / 2, 0)
                rowTo = mAtTheMoneyRow - rowTo + 1
                ' Near the start of the list the value is clamped. With the at-the-money row at 3
                ' and 10 visible rows, 3 - 5 + 1 = -1 becomes 0.
                If rowTo < 0 Then
                    rowTo = 0
                End If
            End If
            PtGridOptionView.TopRowIndex = rowTo
        End If
        ' Ends the wait cursor set by the tab and call/put handlers, whether or not the scroll
        ' position was changed.
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub PtGridOptionView_ShowGridMenu(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.GridMenuEventArgs) Handles PtGridOptionView.ShowGridMenu

    End Sub

    ''' <summary>
    ''' Keeps the selected tab in view after a resize by starting the visible pages up to three
    ''' before it.
    ''' </summary>
    Private Sub PTFormOptionQuotes_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Not Me.DesignMode Then
            ' Example: with tab 7 selected the first visible page is 4. With tab 1 selected, or no
            ' selection (-1), it is 0.
            TabControlExpiries.FirstVisiblePageIndex = Math.Max(TabControlExpiries.SelectedTabPageIndex - 3, 0)
        End If
    End Sub

End Class

End Namespace
