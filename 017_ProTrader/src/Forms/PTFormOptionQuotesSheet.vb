' Shows option quotes for the symbol in the first row of the quote grid as a banded grid with one
' row per strike and one band per expiry, each band holding a bid and an ask link column. A symbol
' change rebuilds the expiry map and columns in CreateExpiryLabels, then UpdateQuoteSheet hands
' the price on; BackgroundWork calls populatePriceTable to match every expiry's quotes against the
' selected expiry's strikes, and UpdateOptionGrid merges them into the grid and centres the
' at-the-money row. m_currentSelectedExpiryTab, m_expiries and m_priceTable are shared between
' these steps. ignorePriceUpdate lets a refresh run only after it has been re-armed, and
' ButtonUpdate's Enabled state serves as a busy flag. Clicking a price opens an order form, and
' clicking a band header selects another expiry.
Imports PTStrings
Imports Models
Imports PTPresentation
Imports MelneVioInterfaces
Imports System.Threading
Imports EvtaTro.ProTrader.Model.Interfaces
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.Controls.PTGridDEBandedGridViewBase
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace Forms
Partial Public Class PTFormOptionQuotesSheet
    Inherits PTFormCashQuoteExp

#Region " Private Fields "
    ''' <summary>
    ''' Selection state for the chosen expiry band. strikes is rebuilt by populatePriceTable
    ''' whenever it is Nothing. atmRow is the 0-based index of the first strike above the mid rate,
    ''' or -1 if there is none. strikeDecimals feeds the strike_precision column.
    ''' </summary>
    Private Structure expiryTabSelection
        Dim selectedExpiryIndex As Integer
        Dim strikes As List(Of double)
        dim atmRow as integer
        dim strikeDecimals as integer
    End Structure

    ''' <summary>
    ''' Set in BackgroundWork. Title and UpdateOptionGrid only use them when both this field and
    ''' mCurrentCompanyPrices are set.
    ''' </summary>
    Private mCurrentPrice As IPrices
    Private mCurrentCompanyPrices As ICompanyPrices
    ''' <summary>
    ''' Number of expiries in m_expiries, or -1 when none are loaded. Below 1,
    ''' CreateOptionGridColumns hides the option grid, and BackgroundWork retries
    ''' CreateExpiryLabels.
    ''' </summary>
    Private mExpiryCount As Integer = -1
    ''' <summary>
    ''' Copied from UpdateQuoteSheet's argument, passed to the next MergeData, then cleared so only
    ''' that merge best-fits.
    ''' </summary>
    Private mForceBestFit As Boolean = False

    ''' <summary>
    ''' Checked with the user's option-trading right before a price click may open an order form.
    ''' </summary>
    Protected mTradingIsAllowed As Boolean = True
#End Region

#Region " Default Constructor"

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, True)
        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        Me.CreateOptionGridColumns()

        ' The quote grid holds a single row; row 0's col.cross.rate, the symbol long name, is read
        ' by every method here.
        Me.PTQuoteGridView.AddNewRow()
        Me.PTQuoteGridView.EnableHighlightTracking = False
        Me.PTQuoteGrid.BestFitHeight()
        Me.PTQuoteGridView.Bands("col.int.long.percentage").Visible = False
        Me.PTQuoteGridView.Bands("col.int.long.base.currency").Visible = False
        Me.PTQuoteGridView.Bands("col.int.short.percentage").Visible = False
        Me.PTQuoteGridView.Bands("col.int.short.base.currency").Visible = False

        Me.PTQuoteGrid.Dock = DockStyle.Top
        Me.PanelBottom.Dock = DockStyle.Fill

        ' ignorePriceUpdate starts True, so BackgroundWork ignores prices. A form loaded from a
        ' workspace is armed at once so its first update fills the grid.
        If LoadedByWorkspace Then
            Me.ignorePriceUpdate = False
        End If
    End Sub
#End Region

#Region " UserControls related declaration "

#Region " Grid Controls Declaration "

    ''' <summary>
    ''' Raised while UpdateOptionGrid merges data and lowered again in its Finally block.
    ''' </summary>
    Private mDontUpdatePrice As Boolean = False

    Private mFirstExpiry As Integer = 1

#End Region

#End Region

#Region " Windows Form Base "

#Region " Elements "

    ''' <summary>
    ''' Rows are strikes produced by populatePriceTable, so the user cannot add or remove them.
    ''' </summary>
    Protected Overrides ReadOnly Property CanAddRemoveRows() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property FormToolTip() As System.Windows.Forms.ToolTip
        Get
            Return Me.ToolTip
        End Get
    End Property

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.option.quotes.sheet")
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            ' The caption adds the symbol and the Calls or Puts label only after a price has
            ' arrived. Any failure falls back to the plain default title.
            Try
                Dim titleText As String = DefaultTitle
                If mCurrentPrice IsNot Nothing And mCurrentCompanyPrices IsNot Nothing Then
                    titleText += " - " & mCurrentPrice.SymbolLongName & " "
                    If RadioButtonCalls.Checked Then
                        titleText += RadioButtonCalls.Text
                    Else
                        titleText += RadioButtonPuts.Text
                    End If
                End If
                Return titleText
            Catch ex As Exception
                Return DefaultTitle
            End Try
        End Get
    End Property

    ''' <summary>
    ''' With AutoCheck off, RadioButtonCalls_Click alone decides which button is checked.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()

        Me.RadioButtonCalls.Text = mStrings.GetValue("lbl.calls")
        Me.RadioButtonCalls.AutoCheck = False
        Me.RadioButtonPuts.Text = mStrings.GetValue("lbl.puts")
        Me.RadioButtonPuts.AutoCheck = False
        Me.ButtonUpdate.Text = mStrings.GetValue("button.update")

        Me.MenuAddAlert.Text = mStrings.GetValue("menu.add.alert")
        AddAlertMenuItem(Me.PtGridOptionView, New EventHandler(AddressOf Me.AlertItem_Click))

        PtGridOptionView.Style = Main.workspace.styles.grid

        ' Force calls selection if none was made
        If Not Me.RadioButtonCalls.Checked And Not Me.RadioButtonPuts.Checked Then
            Me.RadioButtonCalls.Checked = True
        End If

        ' Removed again in FormClosing.
        AddHandler PtGridOptionDE.VisibleChanged, AddressOf PtGridOptionDE_VisibleChanged

        MyBase.OnLoadCore()
    End Sub

    ''' <summary>
    ''' When the option grid becomes visible, the ATM row is centred, since its visible row count is
    ''' known only then.
    ''' </summary>
    Private Sub PtGridOptionDE_VisibleChanged(sender As Object, e As EventArgs)
        If PtGridOptionDE.Visible Then
            CenterAtTheMoneyRow()
        End If
    End Sub

    Private Sub PtGridOptionView_LinkCellClicked(sender As Object, e As LinkCellEventArgs) Handles PtGridOptionView.LinkCellClicked

        ' An empty symbol means no product is chosen, so there is nothing to trade.
        If Not mTradingIsAllowed OrElse Not PTUser.currentUser.AllowOptionTrading Then Exit Sub
        Dim expiryStr = Me.PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate")
        If String.IsNullOrEmpty(expiryStr) Then Exit Sub

        Dim type As Models.PTOrderOperationType
        Dim priceType As MelneVioInterfaces.PriceValueTypes
        ' Column field names come from the owning band: col.bid sells at the bid and col.ask buys
        ' at the ask.
        Dim colName = GetFieldNameForColumn(e.col)
        If colName = "col.bid" Then
            type = Models.PTOrderOperationType.Sell
            priceType = PriceValueTypes.Bid
        ElseIf colName = "col.ask" Then
            type = Models.PTOrderOperationType.Buy
            priceType = PriceValueTypes.Ask
        Else
            type = Models.PTOrderOperationType.CanDeal
        End If

        ' The expiry number comes from the parent band's name, e.g. a column under band 3 reads
        ' the quote from hidden column oq-3.
        Dim expiryIx = GetExpiryForColumn(e.col)
        Dim optQuote = DirectCast(Me.PtGridOptionView.GetRowCellValue(e.rowHandle, $"oq-{expiryIx}"), IOptionQuote)
        ' The order form opens only for a quote whose clicked side is valid.
        If optQuote Is Nothing OrElse optQuote.Status(priceType) <> PriceDataStatus.Valid Then Exit Sub

        Dim optt As fxbOptionType
        If Me.RadioButtonCalls.Checked Then
            optt = fxbOptionType.Call
        Else
            optt = fxbOptionType.Put
        End If
        ' The strike is read from the clicked row and passed to the order form with the expiry's
        ' tenor.
        Dim strike = Utilities.Conversion.StrToDouble(Me.PtGridOptionView.GetRowCellValue(e.rowHandle, "col.strike").ToString)
        Dim deal = Main.mainForm.GetOrderForm()
        Dim cpShortName = Models.Application.ApplicationModel.SymbolShortName(expiryStr)
        deal.InitializeForm(type, cpShortName, 0, Nothing, optt, strike, GetQuoteExpiry(expiryIx))
        deal.DisplayForm()
    End Sub

    ''' <summary>
    ''' Only expiry bands have numeric names. For them the selected or unselected style is reapplied
    ''' on every paint; the header is filled inset by one pixel, the caption is drawn, and Handled
    ''' suppresses the default drawing.
    ''' </summary>
    Private Sub PtGridOptionView_CustomDrawBandHeader(sender As Object, e As BandHeaderCustomDrawEventArgs) Handles PtGridOptionView.CustomDrawBandHeader
        Dim selIx As Integer
        If Integer.TryParse(e.Band.Name, selIx) Then
            SetBandHeaderStyle(e.Band, m_currentSelectedExpiryTab.selectedExpiryIndex, m_expiries(selIx))

            Using BackBrush As Brush = New SolidBrush(e.Band.AppearanceHeader.BackColor)
                Dim r = e.Bounds
                r.Inflate(-1, -1)
                e.Cache.FillRectangle(BackBrush, r)
                Dim cr = e.Info.CaptionRect
                Using ForeBrush As Brush = New SolidBrush(e.Band.AppearanceHeader.ForeColor)
                    e.Appearance.DrawString(e.Cache, e.Band.Caption, cr, ForeBrush)
                End Using
                e.Handled = True
            End Using
        End If

    End Sub
    Private Sub PtGridOptionView_CustomDrawCell(sender As Object, e As RowCellCustomDrawEventArgs) Handles PtGridOptionView.CustomDrawCell
        Dim Fieldname = GetFieldNameForColumn(e.Column)
        ' The condition holds for row handles atmRow-1 and atmRow, the last strike at or below the
        ' mid rate and the first above it. With atmRow 2 these are rows 1 and 2; with atmRow -1 no
        ' row matches.
        If e.RowHandle + 1 = m_currentSelectedExpiryTab.atmRow Or e.RowHandle + 1 = m_currentSelectedExpiryTab.atmRow + 1 Then
            e.Appearance.font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Bold)
            ' Strike and hidden cells, and bid/ask cells still in the default row colour, take the
            ' ATM colour, so a price already coloured by the grid keeps its colour.
            If (Fieldname <> "col.bid" AndAlso Fieldname <> "col.ask") OrElse e.Appearance.ForeColor = Main.workspace.styles.grid.fontRow.foreColor Then
                e.Appearance.ForeColor = Main.workspace.styles.grid.ATMRowColor.ToColor()
            End If
        End If
        If Fieldname = "col.strike" Then
            e.Appearance.font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Bold)
        End If
    End Sub

    Private Function GetQuoteExpiry(col As GridColumn) As String
        Return GetQuoteExpiry(GetExpiryForColumn(col))
    End Function

    ''' <summary>
    ''' Throws if expiryIx is not a key of m_expiries.
    ''' </summary>
    Private Function GetQuoteExpiry(expiryIx As Integer) As String
        Return m_expiries(expiryIx).tenor
    End Function

    ''' <summary>
    ''' selectedExpiryIndex is 1-based, matching both the keys of m_expiries and the band names.
    ''' </summary>
    Private m_currentSelectedExpiryTab As expiryTabSelection
    ''' <summary>
    ''' Keyed 1..mExpiryCount in the order the application returns expiries.
    ''' </summary>
    Private m_expiries As New Dictionary(Of Integer, Models.Application.ExpiryDisplay)

    Private Delegate Sub CreateExpiryLabelsDelegate()
    ''' <summary>
    ''' Clears the selection and expiry map, then renumbers the symbol's expiries from 1 and picks
    ''' the one whose tenor equals Tenor, else the first. The early exits leave mExpiryCount at -1.
    ''' </summary>
    Private Sub CreateExpiryLabels(Optional Tenor As String = "")

        m_currentSelectedExpiryTab.selectedExpiryIndex = -1
        m_currentSelectedExpiryTab.strikes = Nothing
        m_currentSelectedExpiryTab.atmRow = -1

        Me.m_expiries.Clear()
        mExpiryCount = -1

        Dim expiryStr = Me.PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate")
        If expiryStr = "" Then Exit Sub

        Dim shortTitle = Models.Application.ApplicationModel.SymbolShortName(expiryStr)
        If shortTitle Is Nothing Then Exit Sub
        Dim exs = Main.ptApplication.ExpiryList(shortTitle)
        If exs Is Nothing Then Exit Sub
        ' Example: with expiries 1W, 1M, 3M and Tenor "1M", the map becomes 1→1W, 2→1M, 3→3M and
        ' the selection is 2. With an empty Tenor only the first pass sets it, to 1.
        Dim expiryNum As Integer = 1
        For Each ed In exs
            Dim expiry = ed.valueObject
            Me.m_expiries(expiryNum) = expiry
            If Not String.IsNullOrEmpty(Tenor) Then
                If expiry.tenor = Tenor Then
                    m_currentSelectedExpiryTab.selectedExpiryIndex = expiryNum
                End If
            ElseIf m_currentSelectedExpiryTab.selectedExpiryIndex < 1 Then
                m_currentSelectedExpiryTab.selectedExpiryIndex = expiryNum
            End If

            ' Overwritten on each pass; populatePriceTable sets the selected expiry's decimals
            ' when it rebuilds the strikes.
            m_currentSelectedExpiryTab.strikeDecimals = Models.Application.ApplicationModel.GetStrikeDecimalPlaces(expiryStr, expiry.expiryDate)
            expiryNum += 1
        Next

        ' A Tenor that matched nothing still leaves a valid selection.
        If m_currentSelectedExpiryTab.selectedExpiryIndex < 1 Then
            m_currentSelectedExpiryTab.selectedExpiryIndex = 1
        End If
        ' expiryNum ends one past the last key, so three expiries give mExpiryCount 3.
        mExpiryCount = expiryNum - 1
        Me.CreateOptionGridColumns()
    End Sub


    ''' <summary>
    ''' Workspaces read the selected tenor, or "" if there is none. The setter reloads all expiries
    ''' and selects that tenor.
    ''' </summary>
    Public Property selectedExpiry As String
        Get
            Dim expiry As Models.Application.ExpiryDisplay = Nothing
            If Me.m_expiries.TryGetValue(Me.m_currentSelectedExpiryTab.selectedExpiryIndex, expiry) Then
                Return If(expiry?.tenor, "")
            Else
                Return ""
            End If
        End Get
        Set(value As String)
            Me.CreateExpiryLabels(value)
        End Set
    End Property

    ''' <summary>
    ''' Clearing strikes makes the next populatePriceTable rebuild the rows from the new expiry's
    ''' strike list. The headers are restyled at once, and the ATM row is centred after the refresh.
    ''' </summary>
    Private Sub SelectExpiry(selectedExpiryIx As Integer)
        m_currentSelectedExpiryTab.selectedExpiryIndex = selectedExpiryIx
        m_currentSelectedExpiryTab.strikes = Nothing
        For Each kvp In Me.m_expiries
            SetBandHeaderStyle(kvp.Key, selectedExpiryIx, kvp.Value)
        Next
        mCenterATMRows = True
        UpdateQuoteSheet(False)
    End Sub

    Private Sub SetBandHeaderStyle(expiryIx As Integer, selectedExpiryIx As Integer, expiry As Models.Application.ExpiryDisplay)
        SetBandHeaderStyle(Me.PtGridOptionView.Bands(expiryIx), selectedExpiryIx, expiry)
    End Sub
    ''' <summary>
    ''' Treats the band index as the expiry number, the same numbering PostBackgroundWork uses. The
    ''' selected band shows the short title in selected-tab colours; the others show the unselected
    ''' text.
    ''' </summary>
    Private Shared Sub SetBandHeaderStyle(bnd As GridBand, selectedExpiryIx As Integer, expiry As Models.Application.ExpiryDisplay)
        If bnd.Index = selectedExpiryIx Then
            bnd.AppearanceHeader.BackColor = Main.workspace.styles.tabStyle.backColorSelectedTab.ToColor()
            bnd.AppearanceHeader.Font = Main.workspace.styles.tabStyle.fontSelectedTab.ToFont()
            bnd.AppearanceHeader.ForeColor = Main.workspace.styles.tabStyle.fontSelectedTab.foreColor.ToColor()
            bnd.Caption = expiry.shortTitle
        Else
            bnd.AppearanceHeader.BackColor = Main.workspace.styles.tabStyle.backColorUnselectedTab.ToColor()
            bnd.AppearanceHeader.Font = Main.workspace.styles.tabStyle.fontUnselectedTab.ToFont()
            bnd.AppearanceHeader.ForeColor = Main.workspace.styles.tabStyle.fontUnselectedTab.foreColor.ToColor()
            bnd.Caption = expiry.unselectedDisplay
        End If
        ' The tab style supplies the font family and style, but the size is always set to 8.25
        ' points.
        bnd.AppearanceHeader.Font = New Font(bnd.AppearanceHeader.Font.FontFamily, 8.25F, bnd.AppearanceHeader.Font.Style)
    End Sub
    ''' <summary>
    ''' A new symbol needs its own expiries and columns before prices are requested, hence this
    ''' order.
    ''' </summary>
    Private Sub PTQuoteGridView_SymbolComboValueChanged(sender As Object, e As PTGridDEView.SymbolComboEventArgs) Handles PTQuoteGridView.SymbolComboValueChanged
        Me.CreateExpiryLabels()
        Me.UpdateQuoteSheet(True)
    End Sub

    ''' <summary>
    ''' Rebuilds every column from mExpiryCount and marshals itself onto the UI thread when called
    ''' from a worker.
    ''' </summary>
    Private Sub CreateOptionGridColumns()
        If mStrings Is Nothing Then Exit Sub

        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf CreateOptionGridColumns))
            Exit Sub
        End If


        Me.PtGridOptionView.DataClear(True)

        ' Without expiries the grid stays hidden and no columns are built.
        If mExpiryCount < 1 Then
            Me.PtGridOptionDE.Visible = False
            Exit Sub
        Else
            Me.PtGridOptionDE.Visible = True
        End If

        ' Hidden columns hold the symbol long name and the strike precision. col.strike names
        ' strike_precision in its arguments, and the bid/ask columns name col.cross.rate.
        Me.PtGridOptionView.CreateDataColumn("col.cross.rate", GetType(String), Nothing,
                                      HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

        Me.PtGridOptionView.CreateDataColumn("strike_precision", GetType(Object), Nothing,
                                      HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)

        Me.PtGridOptionView.CreateDataColumn("col.strike", GetType(Decimal), Nothing,
                                      HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.StrikePriceString, False, 0, FormatType.None, Nothing, -1, Nothing, "strike_precision", Nothing, Nothing)

        ' Expiry i gets band i with child bands oq, col.bid and col.ask. The columns are named
        ' oq-i, CStr(2i-1) and CStr(2i), so expiry 3 uses oq-3, "5" and "6".
        For i = 1 To mExpiryCount
            Me.PtGridOptionView.CreateDataColumn($"oq-{i}", GetType(Object), {CStr(i), "oq"},
                                      HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
            Me.PtGridOptionView.CreateDataColumn(CStr(2 * i - 1), GetType(Decimal), {CStr(i), "col.bid"},
                                          HorzAlignment.Far, ptGridColumnType.Link, ptGridFormatType.ProductPriceString, False, 2 * i - 1, FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.bid", 21)
            Me.PtGridOptionView.CreateDataColumn(CStr(2 * i), GetType(Decimal), {CStr(i), "col.ask"},
                                          HorzAlignment.Far, ptGridColumnType.Link, ptGridFormatType.ProductPriceString, False, 2 * i, FormatType.None, Nothing, -1, Nothing, "col.cross.rate", "lbl.no.offer", 3)
        Next

        Me.PtGridOptionView.CreateLayout(DockStyle.Fill, WordWrap.NoWrap)

        ' The strike band stays pinned on the left and rows sort by ascending strike.
        Me.PtGridOptionView.Bands("col.strike").Fixed = FixedStyle.Left
        Me.PtGridOptionView.SetSort("col.strike", DevExpress.Data.ColumnSortOrder.Ascending)


    End Sub

    Private Sub UpdateExpiryNames()
        Me.SetWindowTitle()
    End Sub

    Private isWindowVisible As Boolean = True
    Private ignorePriceUpdate As Boolean = True
    ''' <summary>
    ''' Runs the base update, then refreshes the option grid once for the symbol in the quote grid.
    ''' ignorePriceUpdate is set again on success, so later prices are ignored until something
    ''' re-arms it.
    ''' </summary>
    Protected Overrides Sub BackgroundWork(ByVal symbol As String, ByRef companyPrice As ICompanyPrices, ByVal ClearBeforeMerge As Boolean, ByVal forceBestFit As Boolean)

        Try
            ' A hidden form skips the work unless a best fit was asked for.
            If Not forceBestFit AndAlso Not Me.Visible Then Exit Sub
            If ignorePriceUpdate Then Exit Sub
            If Me.CanContinuePriceUpdate Then
                MyBase.BackgroundWork(symbol, companyPrice, ClearBeforeMerge, forceBestFit)
            End If
            If Me.PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate") = "" Then Exit Sub

            ' Expiries are loaded here if the symbol was set before they were available.
            If mExpiryCount < 1 Then
                Me.CreateExpiryLabels()
            End If


            Try
                Dim crossRateStr = Me.PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate")
                If String.IsNullOrEmpty(crossRateStr) Then Exit Sub

                ' companyPrice is ByRef, so a price fetched here also reaches the caller. A price
                ' for another symbol is ignored.
                If companyPrice Is Nothing Then
                    companyPrice = Main.ptApplication.GetCurrentPrice(crossRateStr)
                    If companyPrice Is Nothing Then Exit Sub
                ElseIf crossRateStr <> companyPrice.Prices.SymbolLongName Then
                    Exit Sub
                End If

                If Me.CanContinuePriceUpdate Then
                    mCurrentPrice = companyPrice.Prices
                    ' The company prices are looked up again by Symbol, since populatePriceTable
                    ' takes the option ranges from this object.
                    mCurrentCompanyPrices = Main.ptApplication.GetCurrentPrice(mCurrentPrice.Symbol)
                End If

                If Me.CanContinuePriceUpdate Then
                    ' Disabling the button marks the form busy, so the radio and header clicks are
                    ' refused until the Finally block re-enables it.
                    Me.ButtonUpdate.SetEnabledThreaded(False)
                    populatePriceTable()
                    Me.UpdateOptionGrid()
                End If

                If Me.CanContinuePriceUpdate Then
                    Me.UpdateExpiryNames()
                End If

                If forceBestFit Then
                    Me.PTQuoteGridView.BestFitColumns(True)
                    PtGridOptionView.BestFitColumns()
                End If

                ' Only reached on success; after an exception the flag stays cleared.
                ignorePriceUpdate = True
            Catch ex As Exception
                If mApplication.running And Not mClosing Then
                    mMsgBox.LogErrorMsg(ex)
                End If
            End Try
        Catch ex As Exception
            mMsgBox.LogErrorMsg(ex)
        Finally
            ' Runs on every exit, including the early ones.
            Me.ButtonUpdate.SetEnabledThreaded(True)
        End Try
    End Sub

    ''' <summary>
    ''' Expiry 1 already sits next to the strike band. For a later one, scrolling to its ask column
    ''' brings the selected band into view.
    ''' </summary>
    Protected Overrides Sub PostBackgroundWork(ByVal symbol As String, ByRef companyPrices As ICompanyPrices)
        If m_currentSelectedExpiryTab.selectedExpiryIndex > 1 Then
            Dim band = PtGridOptionView.Bands(m_currentSelectedExpiryTab.selectedExpiryIndex)
            PtGridOptionView.MakeColumnVisible(band.Children("col.ask").Columns(0))
        End If
    End Sub

    'Populate priceTable
    Private Sub populatePriceTable()
        ' Builds m_priceTable: strike index (1-based) → expiry key (0-based) → quote or Nothing,
        ' using the selected expiry's strikes as the rows.
        m_priceTable = New Dictionary(Of Integer, Dictionary(Of Integer, IOptionQuote))
        Dim optt As fxbOptionType
        If Me.RadioButtonCalls.Checked Then
            optt = fxbOptionType.Call
        Else
            optt = fxbOptionType.Put
        End If

        ' strikes is Nothing after a symbol, expiry or price-config change. Otherwise the existing
        ' rows and atmRow are reused, and only the quotes are reloaded.
        If m_currentSelectedExpiryTab.strikes Is Nothing Then
            m_currentSelectedExpiryTab.strikes = New List(Of Double)
            If m_currentSelectedExpiryTab.selectedExpiryIndex > 0 Then
                m_currentSelectedExpiryTab.atmRow = -1
                ' Mid rate of the underlying. For example, bid 1.1230 and ask 1.1238 give 1.1234.
                Dim ccy1Rate = (mCurrentPrice.PriceData(PriceValueTypes.Bid) + mCurrentPrice.PriceData(PriceValueTypes.Ask)) / 2.0
                Dim expiry = m_expiries(m_currentSelectedExpiryTab.selectedExpiryIndex)
                m_currentSelectedExpiryTab.strikeDecimals = Models.Application.ApplicationModel.GetStrikeDecimalPlaces(Me.PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate"), expiry.expiryDate)
                Dim optionRange As IOptionQuoteRange
                If optt = fxbOptionType.Call Then
                    optionRange = PricesDataProvider.CurrentOptionQuoteRange(fxbOptionType.Call, expiry.tenor, mCurrentCompanyPrices)
                Else
                    optionRange = PricesDataProvider.CurrentOptionQuoteRange(fxbOptionType.Put, expiry.tenor, mCurrentCompanyPrices)
                End If
                Dim i As Integer = 0
                For j = 1 To optionRange.Count
                    Dim strikeVal = optionRange(j).StrikePrice
                    ' Records the 0-based index of the first strike above the mid. With strikes
                    ' 1.10, 1.12, 1.13 and mid 1.1234 this is 2; if no strike is higher it stays
                    ' -1.
                    If m_currentSelectedExpiryTab.atmRow = -1 And strikeVal > ccy1Rate Then m_currentSelectedExpiryTab.atmRow = i
                    m_currentSelectedExpiryTab.strikes.Add(strikeVal)
                    i += 1
                Next

            End If
        End If

        ' Every expiry is matched against the same strike list, so an expiry lacking a strike gets
        ' Nothing for that row.
        For exIx = 1 To mExpiryCount
            Dim expiryDisp = m_expiries(exIx)
            Dim optionRange As IOptionQuoteRange
            If optt = fxbOptionType.Call Then
                optionRange = PricesDataProvider.CurrentOptionQuoteRange(fxbOptionType.Call, expiryDisp.tenor, mCurrentCompanyPrices)
            Else
                optionRange = PricesDataProvider.CurrentOptionQuoteRange(fxbOptionType.Put, expiryDisp.tenor, mCurrentCompanyPrices)
            End If
            ' searchPos is a merge cursor that carries over between strikes. The early exit on a
            ' larger strike is correct only when each range lists strikes in ascending order.
            Dim searchPos As Integer = 1
            For strikeIx = 1 To m_currentSelectedExpiryTab.strikes.Count
                Dim optPriceLine As Dictionary(Of Integer, IOptionQuote) = Nothing
                SyncLock DirectCast(m_priceTable, System.Collections.ICollection).SyncRoot
                    If Not m_priceTable.TryGetValue(strikeIx, optPriceLine) Then
                        optPriceLine = New Dictionary(Of Integer, IOptionQuote)
                        m_priceTable(strikeIx) = optPriceLine
                    End If
                End SyncLock
                Dim strike = m_currentSelectedExpiryTab.strikes(strikeIx - 1)
                Dim dataOption As IOptionQuote = Nothing
                ' Example: strikes 1.10, 1.20, 1.30 against a range 1.05, 1.20, 1.40. 1.10 meets
                ' 1.20 first, giving Nothing. 1.20 matches the second entry. 1.30 moves searchPos
                ' to 2 and stops at 1.40, giving Nothing.
                For optIx = searchPos To optionRange.Count
                    Dim optStrikePrice = optionRange(optIx).StrikePrice
                    If (optStrikePrice < strike) Then
                        searchPos = optIx
                        Continue For
                    ElseIf optStrikePrice = strike Then
                        dataOption = optionRange(optIx)
                        Exit For
                    Else
                        Exit For
                    End If
                Next
                If dataOption IsNot Nothing Then
                    ' The cast requires a MelneVio.COptionQuote. With LastData, the quote is told
                    ' to keep its last data when none is available.
                    CType(dataOption, MelneVio.COptionQuote).NoDataBehavior = NoDataHandlingMode.LastData
                End If

                ' Add throws on a duplicate key, but each expiry key is added once per strike line
                ' because the table is new on each call.
                optPriceLine.Add(exIx - 1, dataOption)
            Next

        Next
    End Sub

    ''' <summary>
    ''' Replaced whole in populatePriceTable; lookups lock on its SyncRoot.
    ''' </summary>
    Dim m_priceTable As Dictionary(Of Integer, Dictionary(Of Integer, IOptionQuote))
    ''' <summary>
    ''' 0 when idle, 1 while UpdateOptionGrid runs; Interlocked keeps two threads from entering
    ''' together.
    ''' </summary>
    Dim gridUpdateSyncPrimitive As Integer = 0

    ''' <summary>
    ''' Merges m_priceTable into the option grid keyed by strike, then centres the ATM row if that
    ''' is pending.
    ''' </summary>
    Private Sub UpdateOptionGrid()
        If Me.Enabled = False Then Exit Sub

        Me.mDontUpdatePrice = True

        ' Exchange returns the old value. Only a caller that finds 0 runs; a concurrent call
        ' returns at once without queuing.
        If Interlocked.Exchange(gridUpdateSyncPrimitive, 1) = 0 Then
            Try
                ' Exit Sub inside the Try still runs the Finally block, so the guard is released.
                If mCurrentPrice Is Nothing Or mCurrentCompanyPrices Is Nothing Then Exit Sub

                ' Every row already in the grid is entered first with only its strike. A strike
                ' also in the current list is then overwritten by its full entry, and equal
                ' strikes share one entry.
                Dim mergeData = New Dictionary(Of Double, PTGridDEView.bulkMatchUpdateData)

                For rowIx = 0 To PtGridOptionView.DataRowCount - 1
                    Dim strike = Utilities.Conversion.StrToDouble(Me.PtGridOptionView.GetRowCellValue(rowIx, "col.strike").ToString)
                    Dim r As New PTGridRow()
                    r("col.strike") = strike

                    mergeData(strike) = New PTGridDEView.bulkMatchUpdateData(r, Nothing, False)
                Next

                ' A strike with no price line is left out of the update.
                For i = 1 To m_currentSelectedExpiryTab.strikes.Count
                    Dim optPriceLine As Dictionary(Of Integer, IOptionQuote) = Nothing
                    SyncLock DirectCast(m_priceTable, System.Collections.ICollection).SyncRoot
                        m_priceTable.TryGetValue(i, optPriceLine)
                    End SyncLock

                    If optPriceLine Is Nothing Then Continue For

                    Dim row As New PTGridRow
                    row("col.strike") = m_currentSelectedExpiryTab.strikes(i - 1)
                    Dim qrow As New PTGridRow
                    qrow("col.cross.rate") = mCurrentPrice.SymbolLongName

                    For Each optPrice In optPriceLine
                        qrow("strike_precision") = m_currentSelectedExpiryTab.strikeDecimals
                        ' optPrice.Key is 0-based, so key 2 fills oq-3.
                        qrow($"oq-{optPrice.Key + 1}") = optPrice.Value
                        Dim ask As Double? = Nothing
                        Dim bid As Double? = Nothing

                        Try
                            If optPrice.Value IsNot Nothing Then
                                Try
                                    ' The Bid price goes into column 2*key+1, the col.bid column
                                    ' of that expiry; Double.MinValue or a non-Valid status leaves
                                    ' the cell empty.
                                    ask = optPrice.Value.PriceData(PriceValueTypes.Bid)
                                    If ask = Double.MinValue OrElse optPrice.Value.Status(PriceValueTypes.Bid) <> PriceDataStatus.Valid Then
                                        ask = Nothing
                                    End If
                                    bid = optPrice.Value.PriceData(PriceValueTypes.Ask)
                                    If bid = Double.MinValue OrElse optPrice.Value.Status(PriceValueTypes.Ask) <> PriceDataStatus.Valid Then
                                        bid = Nothing
                                    End If
                                Finally
                                    ' Runs even when reading a price throws; the outer Try then
                                    ' swallows the exception so the other cells still fill.
                                    LogPricingError(optPrice.Value, PriceValueTypes.Bid, "PTFormOptionQuoteSheet.UpdateOptionGrid")
                                    LogPricingError(optPrice.Value, PriceValueTypes.Ask, "PTFormOptionQuoteSheet.UpdateOptionGrid")
                                End Try
                            End If

                        Catch ex As Exception

                        End Try
                        ' For key 2 these are columns "5" (bid) and "6" (ask), matching
                        ' CreateOptionGridColumns.
                        Dim askIx = 2 * optPrice.Key + 1
                        If Not ask.HasValue Then
                            qrow(CStr(askIx)) = Nothing
                        Else
                            qrow(CStr(askIx)) = ask.Value
                        End If
                        Dim bidIx = 2 * optPrice.Key + 2
                        If Not bid.HasValue Then
                            qrow(CStr(bidIx)) = Nothing
                        Else
                            qrow(CStr(bidIx)) = bid.Value
                        End If
                    Next

                    mergeData(m_currentSelectedExpiryTab.strikes(i - 1)) = New PTGridDEView.bulkMatchUpdateData(row, qrow, row)
                Next

                ' mForceBestFit applies only to this merge.
                PtGridOptionView.MergeData(mergeData.Values.ToList(), mForceBestFit)
                mForceBestFit = False
            Catch ex As Exception
                If mApplication.running And Not mClosing Then
                    mMsgBox.LogErrorMsg(ex)
                End If
            Finally
                Interlocked.Exchange(gridUpdateSyncPrimitive, 0)
                Me.mDontUpdatePrice = False
            End Try
            ' Set by SelectExpiry; CenterAtTheMoneyRow clears it once it can scroll.
            If mCenterATMRows Then
                Me.CenterAtTheMoneyRow()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Logs a price exception stored on the quote for that side, and nothing when there is none.
    ''' </summary>
    Private Shared Sub LogPricingError(opt As IOptionQuote, priceType As PriceValueTypes, prefix As String)
        ' The cast requires a MelneVio.COptionQuote. Callers pass only non-Nothing quotes.
        Dim ex = CType(opt, MelneVio.COptionQuote).PriceException(priceType)
        If ex IsNot Nothing Then
            Models.Application.ApplicationModel.Logger.WriteToLog($"[{prefix}] Error retrieving {priceType.ToString().ToLower()} data for {opt.SymbolLongName} {opt.StrikePrice} {opt.ExpirationDate} {opt.OptionType.ToString().ToLower()} option: {ex.Message}", LoggerConstants.LogLevel.Error)
        End If
    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        Me.PtGridOptionView.Style = Main.workspace.styles.grid
    End Sub

    ''' <summary>
    ''' Shared by both radio buttons. The form's own code checks the clicked button, so Calls and
    ''' Puts stay exclusive, then refreshes the grid and marks the workspace changed.
    ''' </summary>
    Private Sub RadioButtonCalls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonCalls.Click
        Try
            If mClosing = True Then Exit Sub
            ' A disabled update button means a refresh is running, so the click is ignored.
            If Me.ButtonUpdate.Enabled = False Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            Me.RadioButtonCalls.Checked = False
            Me.RadioButtonPuts.Checked = False
            CType(sender, System.Windows.Forms.RadioButton).Checked = True
            Me.UpdateQuoteSheet(False)
            Me.NotifyWorkspaceChanged()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub RadioButtonPuts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonPuts.Click
        Call RadioButtonCalls_Click(sender, e)
    End Sub

#End Region

#End Region

#Region " Utility methods "

    ' Center view on ATM strike
    Private Sub CenterAtTheMoneyRow()
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf CenterAtTheMoneyRow))
            Exit Sub
        End If
        ' Waits until the grid is visible and atmRow is known; atmRow 0 or -1 leaves the scroll
        ' position alone.
        If PtGridOptionDE.Visible AndAlso m_currentSelectedExpiryTab.atmRow > 0 Then
            Dim visibleRows = Me.PtGridOptionDE.VisibleRowsCount() - 1
            ' Puts the ATM row near the middle of the view. Example: atmRow 20 with 11 visible
            ' rows gives visibleRows 10 and top row 15. CInt rounds halves to even, and the top
            ' row is never set below 0.
            Dim topRow = Math.Max(0, CInt(m_currentSelectedExpiryTab.atmRow - visibleRows / 2))

            PtGridOptionView.TopRowIndex = topRow
            mCenterATMRows = False
        End If
    End Sub

#End Region

#Region "Expiry Selection"

    Private Sub PtGridOptionView_MouseDown(sender As Object, e As MouseEventArgs) Handles PtGridOptionView.MouseDown
        Try
            Dim hi = DirectCast(sender, PTGridDEBandedGridViewBase).CalcHitInfo(e.Location)
            ' Only top-level expiry headers switch the selection, and a click while a refresh runs
            ' is ignored.
            If (hi.HitTest = BandedGridHitTest.Band AndAlso hi.InBandPanel AndAlso hi.Band.BandLevel = 0 AndAlso hi.Band.Name <> "col.strike") Then
                'hi.band index is the index within the list of children of the given level, therefore we need to use the band name
                If Not Me.ButtonUpdate.Enabled Then Return
                Dim i as Integer
                ' A name that does not parse leaves i at 0.
                Int32.TryParse(hi.Band?.Name, i)
                SelectExpiry(i)
            End If
        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hovering an expiry header shows its full display text; any other header clears the tooltip.
    ''' </summary>
    Private Sub PtGridOptionView_MouseMove(sender As Object, e As MouseEventArgs) Handles PtGridOptionView.MouseMove
        Dim hi = DirectCast(sender, PTGridDEBandedGridViewBase).CalcHitInfo(e.Location)
        If hi.InBandPanel Then
            Dim i as Integer
            If Int32.TryParse(hi.Band?.Name, i) then
                Dim exp = Me.m_expiries(i)
                Me.PtGridOptionDE.SetToolTip(exp.selectedDisplay)
            else
                Me.PtGridOptionDE.SetToolTip(Nothing)
            End If
        End If
    End Sub
#End Region

#Region " Hover tooltip"
    ''' <summary>
    ''' Builds the tooltip only for bid and ask cells, from the quote in that expiry's hidden oq
    ''' column. Bid cells use the sell indicator and ask cells the buy indicator. Any failure is
    ''' logged and no tooltip is set.
    ''' </summary>
    Private Sub PtGridOptionView_HoverRowCell(sender As Object, e As PTGridDEBandedGridViewBase.hoverRowCellArgs) Handles PtGridOptionView.HoverRowCell
        Try
            Dim column = CType(e.Column, BandedGridColumn)
            Dim fieldname = GetFieldNameForColumn(column)
            If fieldname <> "col.bid" AndAlso fieldname <> "col.ask" Then Exit Sub
            Dim buyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.Buy
            If fieldname = "col.bid" Then buyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.Sell
            Dim expiryIx = GetExpiryForColumn(column)
            Dim optQuote = TryCast(PtGridOptionView.GetRowCellValue(e.rowHandle, $"oq-{expiryIx}"), IOptionQuote)
            If optQuote Is Nothing Then Exit Sub
            Dim decimalPlaces = Models.Application.ApplicationModel.GetSymbolDecimalPlaces(mCurrentCompanyPrices.Prices.Symbol)
            e.tooltipText = Models.Application.ApplicationModel.FinancialDataOptionsTooltipInstance.GetOptionQuoteToolTip(optQuote, buyIndicator, decimalPlaces)
        Catch ex As Exception
            Models.Application.ApplicationModel.Logger.WriteToLog($"Error creating tooltip {ex.Message}", LoggerConstants.LogLevel.Error)
        End Try
    End Sub


    Private Shared Function GetExpiryForColumn(column As GridColumn) As Integer
        Return GetExpiryForColumn(TryCast(column, BandedGridColumn))
    End Function
    ''' <summary>
    ''' The parent band is the expiry band, e.g. "3"; a Nothing column gives 0.
    ''' </summary>
    Private Shared Function GetExpiryForColumn(column As BandedGridColumn) As Integer
        Return CInt(If(column?.OwnerBand.ParentBand.Name, "0"))
    End Function
    Private Shared Function GetFieldNameForColumn(column As GridColumn) As String
        Return GetFieldNameForColumn(TryCast(column, BandedGridColumn))
    End Function

    ''' <summary>
    ''' Returns the child band's name (col.bid, col.ask, oq or col.strike), not the column's name.
    ''' </summary>
    Private Shared Function GetFieldNameForColumn(column As BandedGridColumn) As String
        If column Is Nothing Then Return Nothing
        Return column.OwnerBand.Name
    End Function
#End Region

    Protected Overridable Function GetRequestedDate() As Date
        Return mApplication.GetServerTime
    End Function

    ''' <summary>
    ''' CreateExpiryLabels resets the selection to the first expiry; SelectExpiry then restores the
    ''' earlier index and reloads prices with the new captions.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        Dim selExp = Me.m_currentSelectedExpiryTab.selectedExpiryIndex
        ignorePriceUpdate = False
        Me.CreateExpiryLabels()
        Me.SelectExpiry(selExp)

        'load new language
        Me.RadioButtonCalls.Text = mStrings.GetValue("lbl.calls")
        Me.RadioButtonPuts.Text = mStrings.GetValue("lbl.puts")

        Me.ButtonUpdate.Text = mStrings.GetValue("button.update")

        Me.MenuAddAlert.Text = mStrings.GetValue("menu.add.alert")

        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Fills a price alert raised from the option grid's context menu with the strike, side, option
    ''' type and price of the clicked cell. Menus from other grids are left untouched.
    ''' </summary>
    Private Sub PTFormOptionQuotesSheet_OnBeforeAddAlert(sender As Object, ByRef alert As PTPriceAlert) Handles MyBase.OnBeforeAddAlert
        If PtGridOptionView.ContextMenu.Equals(CType(sender, System.Windows.Forms.MenuItem).Parent) Then
            Dim hoverRowHandle As Integer = PtGridOptionView.MenuShownForRowHandle
            ' Integer.MinValue means the menu was opened outside any row.
            If hoverRowHandle = Integer.MinValue Then Exit Sub
            Dim clickedColumn = PtGridOptionView.FocusedColumn
            Dim isAsk = (GetFieldNameForColumn(clickedColumn) = "col.ask")
            Dim strikePrice As Double = CDbl(Me.PtGridOptionView.GetRowCellValue(hoverRowHandle, "col.strike"))
            Dim qPrice = Utilities.Conversion.StrToDouble(Me.PtGridOptionView.GetRowCellValue(hoverRowHandle, clickedColumn).ToString)
            With alert
                .productLongName = TryCast(Me.PTQuoteGridView.GetRowCellValue(0, "col.cross.rate"), String)
                .productShortName = Models.Application.ApplicationModel.SymbolShortName(.productLongName)
                .isCash = False
                .isPut = Me.RadioButtonPuts.Checked
                .strike = strikePrice
                .isBuy = isAsk
                .price = qPrice
                ' An expiry date is looked up only for bid and ask columns, using the column's
                ' tenor and the server time.
                If mCurrentCompanyPrices IsNot Nothing AndAlso (isAsk OrElse GetFieldNameForColumn(clickedColumn) = "col.bid") Then
                    .expiry = mCurrentCompanyPrices.Settings.PricesSettings(GetQuoteExpiry(clickedColumn), Main.ptApplication.bridgeTrader.ServerDateTime()).ExpirationDate
                End If
            End With
        End If
    End Sub

    Private Sub PTFormOptionQuotesSheet_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        RemoveHandler PtGridOptionDE.VisibleChanged, AddressOf PtGridOptionDE_VisibleChanged
    End Sub
    Private Sub ButtonUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        Me.UpdateQuoteSheet(False)
    End Sub
    ''' <summary>
    ''' Re-arms ignorePriceUpdate, marks the form busy and hands the current price to
    ''' OnFormUpdatePrice. Nothing happens when no symbol or price is available.
    ''' </summary>
    Private Sub UpdateQuoteSheet(ByVal forceBestFit As Boolean, Optional showErrorMsg As Boolean = True)
        Try
            Dim expiryStr = Me.PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate").ToString
            If String.IsNullOrEmpty(expiryStr) Then Exit Sub
            Dim askRange = Main.ptApplication.GetCurrentPrice(expiryStr)
            If askRange Is Nothing Then Exit Sub
            Me.ButtonUpdate.SetEnabledThreaded(False)
            ' Without this, BackgroundWork would ignore the update.
            ignorePriceUpdate = False
            mForceBestFit = forceBestFit
            Me.OnFormUpdatePrice(askRange)
        Catch ex As Exception
            If showErrorMsg Then
                mMsgBox.ErrorMsg(ex)
            Else
                mMsgBox.LogErrorMsg(ex)
            End If
            ' The button is re-enabled here only on failure; on success BackgroundWork re-enables
            ' it in its Finally block.
            ButtonUpdate.SetEnabledThreaded(True)
        End Try
    End Sub

#Region " UserControls event declaration "

    ''' <summary>
    ''' New price settings may change the strikes, so the list is cleared and refreshed; errors are
    ''' logged rather than shown.
    ''' </summary>
    Protected Overrides Sub PriceConfigChange()
        m_currentSelectedExpiryTab.strikes = Nothing
        UpdateQuoteSheet(False, False)
    End Sub

#End Region

End Class
End Namespace
