' Base form for a grid of cash quotes. The constructor builds the grid's columns, and each
' incoming company price is merged into a row keyed by the instrument's long name. Rows gain pip
' values and daily interest figures worked out through the shared application object. Context-menu
' helpers add alert and chart actions, and clicking a linked price cell opens a cash order form.
' Columns must exist before UpdateRowsWithPrice runs, because rows are matched and filled by
' column name. The grid is hidden when a workspace loads and shown again by the first merged
' price.
Imports BridgeTraderInterfaces
Imports ProTrader.Controls
Imports Models.Application

Namespace Forms
''' <summary>
''' Derived forms supply price feeds and menus; they can override the time-column format, the
''' exchange-rate date and ClearGrid, and set mIsHistoricalData.
''' </summary>
Public MustInherit Class PTFormCashQuoteGrid
	
	''' <summary>
	''' Defaults: not loaded by a workspace, dockable, and no configuration events.
	''' </summary>
	Public Sub New()
		MyClass.New(False, True, False)
	End Sub
	
	Public Sub New(ByVal dockableWindow As Boolean)
		MyClass.New(False, dockableWindow, False)
	End Sub
	
	''' <summary>
	''' All constructors end here, so column creation always runs as part of construction.
	''' </summary>
	Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, Optional ByVal handleConfigurationEvents As Boolean = False)
		MyBase.New(LoadedByWorkspace, dockableWindow, handleConfigurationEvents)
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
		' The designer gets an empty grid; CreateGridColumns repeats this check and also needs
		' mStrings.
		If Not DesignMode Then
			CreateGridColumns()
		End If
		
	End Sub
	
    ''' <summary>
    ''' The grid stays hidden until UpdateRowsWithPrice merges a price and makes it visible again.
    ''' </summary>
    Public Overrides Sub OnWorkspaceLoad()
        PTQuoteGrid.Visible = False
    End Sub
	
	''' <summary>
	''' Passed to every pip-value and exchange-rate lookup, so derived forms can switch those
	''' lookups to historical data.
	''' </summary>
	Protected mIsHistoricalData As Boolean = False
	''' <summary>
	''' Read during the base constructor through CreateGridColumns, so an override should return a
	''' constant; derived-class fields are not yet initialized at that point.
	''' </summary>
	Protected Overridable ReadOnly Property mIncludeDateInTimeColumn() As Boolean
		Get
			Return False
		End Get
	End Property
	Protected mApplication As Base.PTApplication = Main.Main.ptApplication
	''' <summary>
	''' The alert is passed ByRef so handlers can fill in or replace it before the dialog is shown.
	''' </summary>
	Protected Event OnBeforeAddAlert(ByVal sender As Object, ByRef alert As Base.PTPriceAlert)
	''' <summary>
	''' Reapplies the workspace grid style after the base form's own style update.
	''' </summary>
	Public Overrides Sub UpdateStyle()
		MyBase.UpdateStyle()
		
		PTQuoteGridView.Style = Main.Main.workspace.styles.grid
		
	End Sub
	
	''' <summary>
	''' Does nothing when mStrings is Nothing or in design mode. The column keys defined here are
	''' the same keys that UpdateRowsWithPrice, ClearGrid and the click handlers use.
	''' </summary>
	Protected Sub CreateGridColumns()
		
		' Format types - change here for general updates
		' *************************************************************************************************
		
		If mStrings IsNot Nothing AndAlso Not Me.DesignMode Then
			
			' The time column shows only the short time unless mIncludeDateInTimeColumn asks for
			' the date as well.
			Dim priceTradeDateFormat As ProTrader.Controls.ptGridFormatType = ProTrader.Controls.ptGridFormatType.DateFormatShortTimeOnly
			
			If mIncludeDateInTimeColumn = True Then
				priceTradeDateFormat = ProTrader.Controls.ptGridFormatType.DateFormatWithShortDate
			End If
			
			' symID is stored but never displayed. Price columns pass "col.cross.rate" in the same
			' trailing slot, while the pip-dollar column passes "2" there with a fixed-decimal
			' format. Bid and ask use the link style, so clicking them raises LinkCellClicked.
			PTQuoteGridView.CreateDataColumn("symID", GetType(System.Int32), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.NotShownInGrid, ProTrader.Controls.ptGridFormatType.Normal, False)
			'ric
			PTQuoteGridView.CreateDataColumn("col.cross.rate", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ProTrader.Controls.ptGridColumnType.ProductCombobox, ProTrader.Controls.ptGridFormatType.Normal, True, 0, , , , , , , 0)
			'bid
			PTQuoteGridView.CreateDataColumn("col.bid", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.HigherLowerColorStyleAndLink, ProTrader.Controls.ptGridFormatType.ProductPriceString, False, 1, , , , , "col.cross.rate", , 32)
			'ask
			PTQuoteGridView.CreateDataColumn("col.ask", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.HigherLowerColorStyleAndLink, ProTrader.Controls.ptGridFormatType.ProductPriceString, False, 2, , , , , "col.cross.rate", , 8)
			'chg
			PTQuoteGridView.CreateDataColumn("col.chg", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.ProductPriceString, False, 6, , , , , "col.cross.rate", , 32)
			'% chg
			PTQuoteGridView.CreateDataColumn("col.percent.chg", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 13, , , , , , , 0)
			'hi
			PTQuoteGridView.CreateDataColumn("col.high", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.HigherLowerColorStyle, ProTrader.Controls.ptGridFormatType.ProductPriceString, False, 4, , , , , "col.cross.rate", , 2)
			''lo
			PTQuoteGridView.CreateDataColumn("col.low", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.HigherLowerColorStyle, ProTrader.Controls.ptGridFormatType.ProductPriceString, False, 5, , , , , "col.cross.rate", , 6)
			'rng
			PTQuoteGridView.CreateDataColumn("col.range", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.ProductPriceString, False, 12, , , , , "col.cross.rate", , 13)
			''op
			PTQuoteGridView.CreateDataColumn("col.open", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.ProductPriceString, False, 3, , , , , "col.cross.rate", , 0)
			PTQuoteGridView.CreateDataColumn("col.last", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.HigherLowerColorStyle, ProTrader.Controls.ptGridFormatType.ProductPriceString, False, 7, , , , , "col.cross.rate", , 30)
			
			'col.party
			PTQuoteGridView.CreateDataColumn("col.party", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 8)
			
            'col.time
            PTQuoteGridView.CreateDataColumn("col.time", GetType(System.DateTime), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, priceTradeDateFormat, False, 9, , , , , , , 26)

            'col.pip.base.currency
            PTQuoteGridView.CreateDataColumn("col.pip.base.currency", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.NonPriceValueString, False, 10, , , , , , , 12)

            'col.pip.dollar
            PTQuoteGridView.CreateDataColumn("col.pip.dollar", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.DecimalFormatFixed, False, 11, , , , , "2", , 12)

            'col.high.low.mid
            PTQuoteGridView.CreateDataColumn("col.high.low.mid", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.ProductPriceString, False, 18, , , , , "col.cross.rate", , 0)

            'col.int.long.percentage
            PTQuoteGridView.CreateDataColumn("col.int.long.percentage", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 14)
			
            'col.int.long.base.currency
            PTQuoteGridView.CreateDataColumn("col.int.long.base.currency", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 15, DevExpress.Utils.FormatType.DateTime, "G")
			
            'col.int.short.percentage
            PTQuoteGridView.CreateDataColumn("col.int.short.percentage", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 16)
			
            'col.int.short.base.currency
            PTQuoteGridView.CreateDataColumn("col.int.short.base.currency", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.Normal, False, 17, DevExpress.Utils.FormatType.DateTime, "G")

            'col.spread
            PTQuoteGridView.CreateDataColumn("col.spread", GetType(System.Decimal), Nothing, DevExpress.Utils.HorzAlignment.Far, ProTrader.Controls.ptGridColumnType.Normal, ProTrader.Controls.ptGridFormatType.ProductPriceString, False, , , , , , "col.cross.rate")

            ' The layout is built only after every column has been added, and it fills the form.
            PTQuoteGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.Wrap)
		End If
		
	End Sub
	
	Protected Overloads Overrides Sub OnShown(ByVal e As System.EventArgs)
		MyBase.OnShown(e)
	End Sub
	
	''' <summary>
	''' Nothing in, nothing done. Settings come from SettingsModels(0), so the price must carry at
	''' least one settings model. Every value is recomputed from the current price on each call.
	''' </summary>
	Protected Sub UpdateRowsWithPrice(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices)
		
		If companyPrice IsNot Nothing Then
			
			Dim price As FxBPricesInterfaces.IPrices = companyPrice.Prices
			
			Dim exchangeRate As Double
			
			Dim ric As String = price.Symbol
			
			Dim dec As Integer = ApplicationModel.GetSymbolDecimalPlaces(ric)
			
			Dim last As Double = price.PriceData(FxBPricesInterfaces.PriceValueTypes.LastPrice)
			
			' The contract size and the long and short charges feed the interest columns below.
			Dim contractSize As Double = companyPrice.SettingsModels(0).GetSAMData(FxBPricesInterfaces.SAMDataValues.ContractSize)
			
			Dim positionSize As Double = companyPrice.SettingsModels(0).GetSAMData(FxBPricesInterfaces.SAMDataValues.RateBuy)
			
			Dim longRate As Double = companyPrice.SettingsModels(0).GetSAMData(FxBPricesInterfaces.SAMDataValues.LongCharge)
			
			Dim shortRate As Double = companyPrice.SettingsModels(0).GetSAMData(FxBPricesInterfaces.SAMDataValues.ShortCharge)
			
			' This key row holds only the long name; MergeData uses it to find the existing row,
			' or to place a new one.
			Dim prevBktCell As PTGridRow = New PTGridRow
			prevBktCell.Add("col.cross.rate", price.SymbolLongName)
			
			Dim currentBktRow As New PTGridRow
			currentBktRow.Add("symID", companyPrice.Symbol.ID)
			currentBktRow.Add("col.bid", companyPrice.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.BidPrice))
			currentBktRow.Add("col.ask", companyPrice.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.AskPrice))
			' The spread is the absolute ask−bid gap, so it stays positive even if the feed
			' crosses; for example, bid 1.1000 and ask 1.1003 give 0.0003.
			currentBktRow.Add("col.spread", Math.Abs(companyPrice.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.AskPrice) - companyPrice.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.BidPrice)))
			currentBktRow.Add("col.open", companyPrice.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.OpenPrice))
			currentBktRow.Add("col.high", companyPrice.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.HighPrice))
			currentBktRow.Add("col.low", companyPrice.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.LowPrice))
			currentBktRow.Add("col.last", companyPrice.Prices.PriceData(FxBPricesInterfaces.PriceValueTypes.LastPrice))
			currentBktRow.Add("col.chg", companyPrice.Prices.CalcData(FxBPricesInterfaces.CalcValueTypes.NetChange))
			currentBktRow.Add("col.range", companyPrice.Prices.CalcData(FxBPricesInterfaces.CalcValueTypes.PricedRange))
			currentBktRow.Add("col.high.low.mid", companyPrice.Prices.CalcData(FxBPricesInterfaces.CalcValueTypes.HighLowMidPrice))
            ' Format with "0.00 %" multiplies by 100, so a change of 0.0125 shows as "1.25 %".
            currentBktRow.Add("col.percent.chg", Format(companyPrice.Prices.CalcData(FxBPricesInterfaces.CalcValueTypes.PercentChange), "0.00 %"))
            currentBktRow.Add("col.time", companyPrice.Prices.TradeDate)
			currentBktRow.Add("col.party", price.BankName)
			
			' Subclasses choose the date through GetExchangeRateDate; by default it is the server
			' time.
			Dim exchangeRateDate As Date = GetExchangeRateDate()
			
			Dim baseCurrency As String = mApplication.BaseCurrency
			
			' The pip value is computed twice: once in the application's base currency and once in
			' USD.
			currentBktRow.Add("col.pip.base.currency", mApplication.GetPipValue(ric, baseCurrency, exchangeRateDate, mIsHistoricalData))
			currentBktRow.Add("col.pip.dollar", mApplication.GetPipValue(ric, "USD", exchangeRateDate, mIsHistoricalData))
			
			' The charges are held as whole percents, so 2.5 becomes 0.025 and shows as "2.50 %".
			currentBktRow.Add("col.int.long.percentage", Format(longRate / 100, "0.00 %"))
			currentBktRow.Add("col.int.short.percentage", Format(shortRate / 100, "0.00 %"))
			
			' This converts the symbol's value into the base currency for the daily interest
			' figures below.
			exchangeRate = mApplication.GetExchangeRate(price.Symbol, baseCurrency, exchangeRateDate, mIsHistoricalData)
			
			' Daily interest is contract × rate% × exchange rate × last price ÷ 365, rounded to a
			' whole number. For example, 100000 × 0.025 × 1 × 1.2 ÷ 365 ≈ 8.22, which rounds to 8.
			' Math.Round defaults to round-half-to-even.
			currentBktRow.Add("col.int.long.base.currency", Math.Round((contractSize * longRate / 100) * exchangeRate * last / 365, 0))
			currentBktRow.Add("col.int.short.base.currency", Math.Round((contractSize * shortRate / 100) * exchangeRate * last / 365, 0))
			
			' The key row identifies the target row and currentBktRow supplies the cell values.
			PTQuoteGridView.MergeData(prevBktCell, currentBktRow, Nothing, False)
			
			' This undoes the hiding done in OnWorkspaceLoad once real data arrives.
			If Not PTQuoteGrid.Visible Then
				PTQuoteGrid.Visible = True
			End If
			
		End If
		
	End Sub
	
	''' <summary>
	''' The base version returns the current server time; overriding it changes the date used for
	''' every pip and rate lookup in UpdateRowsWithPrice.
	''' </summary>
	Protected Overridable Function GetExchangeRateDate() As Date
		Dim cashExchangeRateData As Date = mApplication.GetServerTime
		
		Return cashExchangeRateData
	End Function
	
	Private Sub PtGrid_OnChanged()
		' give workspace the opportunity to be saved
		NotifyWorkspaceChanged()
	End Sub
	
	''' <summary>
	''' Only users allowed to trade cash get an order form. The symbol is taken from the clicked
	''' row's cross-rate text and passed through SymbolShortName before the cash order form is
	''' opened.
	''' </summary>
	Private Sub PtGrid_OnLinkClick(ByVal sender As Object, ByVal e As LinkCellEventArgs) Handles PTQuoteGridView.LinkCellClicked
		If Base.PTUser.currentUser.AllowCashTrading Then
			Dim ric As String = PTQuoteGridView.GetRowCellDisplayText(e.rowHandle, "col.cross.rate")
			' An empty cell has Length 0, which converts to False, so nothing opens.
			If ric.Length Then
				ric = ApplicationModel.SymbolShortName(ric)
				ric = ApplicationModel.SymbolShortName(ric)
				Dim orderForm As Base.IOrderForm = Main.Main.mainForm.GetOrderForm
				orderForm.InitializeForm(Models.PTOrderOperationType.Cash, ric, 0, Nothing, FxBPricesInterfaces.fxbOptionType.fxbNone, 0, "")
				orderForm.DisplayForm()
			End If
		End If
	End Sub
	
	''' <summary>
	''' A separator is added only when the menu already has items. The Tag keeps the resource key
	''' rather than the translated caption.
	''' </summary>
	Protected Sub AddAlertMenuItem(ByRef grid As ProTrader.Controls.PTGridDEView, ByVal onClick As EventHandler)
		If grid.ContextMenu.MenuItems.Count > 0 Then
			grid.ContextMenu.MenuItems.Add("-")
		End If
		grid.ContextMenu.MenuItems.Add(mStrings.GetValue("menu.add.alert"), onClick).Tag = "menu.add.alert"
	End Sub
	
	''' <summary>
	''' The dialog is created with a blank alert and its closing handler is attached first.
	''' OnBeforeAddAlert is then raised so subclasses can prefill the alert before it is shown
	''' without blocking. Any exception is shown to the user instead of propagating.
	''' </summary>
	Protected Sub AlertItem_Click(ByVal sender As Object, ByVal e As EventArgs)
		Try
			Dim f As New Forms.PTFormAlert(False, False)
			f.Alert = New Base.PTPriceAlert
			AddHandler f.FormClosing, AddressOf OnPriceAlertDialogClosing
			RaiseEvent OnBeforeAddAlert(sender, f.Alert)
			
			f.ShowNonModalOnTop()
			
		Catch ex As Exception
			mMsgBox.ErrorMsg(ex)
		End Try
	End Sub
	
	''' <summary>
	''' Only an OK result stores the alert. The whole workspace alert list, not just the new alert,
	''' is then passed to the alert manager.
	''' </summary>
	Private Sub OnPriceAlertDialogClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
		Try
			Dim dlg As PTFormAlert = CType(sender, PTFormAlert)
			If (dlg.DialogResult = Windows.Forms.DialogResult.OK) Then
				Main.Main.workspace.priceAlerts.Add(dlg.Alert)
				mApplication.priceAlertMger.Update(Main.Main.workspace.priceAlerts.items)
			End If
		Catch ex As Exception
			mMsgBox.ErrorMsg(ex)
		End Try
	End Sub
	
	''' <summary>
	''' Adds a chart submenu to the quote grid's own menu. Each item's Tag keeps its resource key,
	''' and ShowChartMenuItem_Click passes that key to LaunchChart as the chart interval.
	''' </summary>
	Protected Sub AddShowChartMenuItem()
		
		Dim s As MenuItem = PTQuoteGridView.ContextMenu.MenuItems.Add(mStrings.GetValue("menu.show.chart.titlecase"))
		s.Tag = "menu.show.chart.titlecase"
		s.MenuItems.Add(mStrings.GetValue("menu.show.chart.ticks.titlecase"), New EventHandler(AddressOf ShowChartMenuItem_Click)).Tag = "menu.show.chart.ticks.titlecase"
		s.MenuItems.Add(mStrings.GetValue("menu.show.chart.one.minute.titlecase"), New EventHandler(AddressOf ShowChartMenuItem_Click)).Tag = "menu.show.chart.one.minute.titlecase"
		s.MenuItems.Add(mStrings.GetValue("menu.show.chart.two.minutes.titlecase"), New EventHandler(AddressOf ShowChartMenuItem_Click)).Tag = "menu.show.chart.two.minutes.titlecase"
		s.MenuItems.Add(mStrings.GetValue("menu.show.chart.five.minutes.titlecase"), New EventHandler(AddressOf ShowChartMenuItem_Click)).Tag = "menu.show.chart.five.minutes.titlecase"
		s.MenuItems.Add(mStrings.GetValue("menu.show.chart.fifteen.minutes.titlecase"), New EventHandler(AddressOf ShowChartMenuItem_Click)).Tag = "menu.show.chart.fifteen.minutes.titlecase"
		s.MenuItems.Add(mStrings.GetValue("menu.show.chart.thirty.minutes.titlecase"), New EventHandler(AddressOf ShowChartMenuItem_Click)).Tag = "menu.show.chart.thirty.minutes.titlecase"
		s.MenuItems.Add(mStrings.GetValue("menu.show.chart.sixty.minutes.titlecase"), New EventHandler(AddressOf ShowChartMenuItem_Click)).Tag = "menu.show.chart.sixty.minutes.titlecase"
		s.MenuItems.Add(mStrings.GetValue("menu.show.chart.daily.titlecase"), New EventHandler(AddressOf ShowChartMenuItem_Click)).Tag = "menu.show.chart.daily.titlecase"
		s.MenuItems.Add(mStrings.GetValue("menu.show.chart.monthly.titlecase"), New EventHandler(AddressOf ShowChartMenuItem_Click)).Tag = "menu.show.chart.monthly.titlecase"
	End Sub
	
	''' <summary>
	''' Nothing happens when the focused row handle is Integer.MinValue. Otherwise the focused row's
	''' cross-rate text is shortened and the chart opens with the clicked item's Tag.
	''' </summary>
	Private Sub ShowChartMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
		If PTQuoteGridView.FocusedRowHandle <> Integer.MinValue Then
			Dim ric As String = Models.Application.ApplicationModel.SymbolShortName(PTQuoteGridView.GetRowCellDisplayText(PTQuoteGridView.FocusedRowHandle, "col.cross.rate"))
			Dim s As MenuItem = CType(sender, MenuItem)
			If Not s Is Nothing AndAlso s.Tag IsNot Nothing Then
				Utilities.PTChartManager.LaunchChart(ric, CStr(s.Tag))
			End If
		End If
	End Sub
	
	''' <summary>
	''' Rows are kept; for each data row a key row with its cross rate is built so ClearColumnData
	''' can find and blank that row's cells.
	''' </summary>
	Protected Overridable Sub ClearGrid()
		Dim r As Integer
		For r = 0 To PTQuoteGridView.DataRowCount - 1
			Dim row As New Controls.PTGridRow
			row.Item("col.cross.rate") = PTQuoteGridView.GetRowCellDisplayText(r, "col.cross.rate")
			PTQuoteGridView.ClearColumnData(row)
		Next 
		
	End Sub
	
	''' <summary>
	''' After a row is removed, the columns are refit to the remaining contents.
	''' </summary>
	Private Sub PTQuoteGridView_RowDeleted(sender As Object, e As EventArgs) Handles PTQuoteGridView.RowDeleted
		PTQuoteGridView.BestFitColumns()
	End Sub
	
End Class
End Namespace
