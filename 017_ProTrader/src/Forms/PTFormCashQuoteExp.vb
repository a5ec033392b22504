' A grid of cash or currency-pair quotes that can be built as a Spot list, a CFD list or an empty
' user list. Construction seeds Spot and CFD grids with default symbols that exist in the
' company's symbol list. Prices arrive either for one product through OnFormUpdatePriceCore, or as
' a full refresh requested with no price by symbol edits, language changes and visibility. Both
' paths go through UpdateData to BackgroundWork and then the PostBackgroundWork hook for
' subclasses. mSyncRoot serialises symbol-change resets against full refreshes, and mClosing stops
' updates once the form is closing.
Option Strict On
Option Explicit On 

Imports ProTrader.Config
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.Utilities
Imports Models
Imports Models.Application
Imports MibeVanPricesInterfaces
Imports EvtaTro.ProTrader.Model.Interfaces.LoggerConstants
Imports DevExpress
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls

Imports System.Globalization
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Forms
Imports System.Drawing

Namespace Forms
Public Class PTFormCashQuoteExp

#Region " Constructor & Destructor "
    ''' <summary>
    ''' Not workspace-loaded, dockable and CreateNew, so the grid starts with no default rows.
    ''' </summary>
    Public Sub New()
        Me.New(False, True, PTDefaultQuotes.QuoteGridTypes.CreateNew)
    End Sub

    Public Sub New(ByVal dockableWindow As Boolean)
        Me.New(False, dockableWindow, PTDefaultQuotes.QuoteGridTypes.CreateNew)
    End Sub
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, Optional ByVal handleConfigurationEvents As Boolean = False)
        Me.New(LoadedByWorkspace, dockableWindow, PTDefaultQuotes.QuoteGridTypes.CreateNew, handleConfigurationEvents)
    End Sub

    ''' <summary>
    ''' quoteType must be set before CreateDefaultRows, because it picks the default symbol list.
    ''' Default rows are skipped in the designer.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, ByVal quoteGridType As PTDefaultQuotes.QuoteGridTypes, Optional ByVal handleConfigurationEvents As Boolean = False)
        MyBase.New(LoadedByWorkspace, dockableWindow, handleConfigurationEvents)
        quoteType = quoteGridType

        Me.InitializeComponent()

        If Not DesignMode Then
            CreateDefaultRows()
        End If

    End Sub
#End Region

#Region " Class Const/Var "
    ''' <summary>
    ''' Chooses the title and the default symbol list. CreateNew, and any other value besides Spot
    ''' and CFD, gives the generic title and an empty grid.
    ''' </summary>
    Private quoteType As PTDefaultQuotes.QuoteGridTypes = PTDefaultQuotes.QuoteGridTypes.CreateNew
    ''' <summary>
    ''' mCenterATMRows and mParametersGUID are reset together, under mSyncRoot, whenever a row's
    ''' symbol changes in live mode.
    ''' </summary>
    Protected mCenterATMRows As Boolean = True
    Protected mParametersGUID As Guid = Guid.NewGuid
    Protected mFirstOnScroll As Boolean = True
    ''' <summary>
    ''' Locked both by the symbol-change reset and by the full-row refresh, so the two never
    ''' interleave.
    ''' </summary>
    Protected mSyncRoot As Object = New Object
    ''' <summary>
    ''' Captured at construction and recaptured by UpdateLanguage. BackgroundWork writes them back
    ''' onto whichever thread runs it.
    ''' </summary>
    Private currentApplicationCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
    Private currentApplicationUICulture As CultureInfo = Thread.CurrentThread.CurrentUICulture
#End Region

#Region " Public Properties "
    ''' <summary>
    ''' Subclasses return False to suppress the add-row and delete-row context menu items.
    ''' </summary>
    Protected Overridable ReadOnly Property CanAddRemoveRows() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Select Case quoteType
                Case PTDefaultQuotes.QuoteGridTypes.Spot
                    Return mStrings.GetValue("title.cash.quotes.spot")

                Case PTDefaultQuotes.QuoteGridTypes.CFD
                    Return mStrings.GetValue("title.cash.quotes.cfd")

                Case Else
                    Return mStrings.GetValue("title.cash.quotes")

            End Select
        End Get
    End Property
#End Region

#Region " Events "

    Protected Overrides Sub OnLoadCore()

        If CanAddRemoveRows Then
            PTQuoteGridView.ContextMenuCreateAddRowItem()
            PTQuoteGridView.ContextMenuCreateDeleteRowItem()
        End If

        AddAlertMenuItem(PTQuoteGridView, New EventHandler(AddressOf AlertItem_Click))

        ' The chart menu item is offered only when the application allows premium charts.
        If (Main.Main.ptApplication.CanViewPremiumCharts()) Then
            AddShowChartMenuItem()
        End If

    End Sub

    Private Sub PTFormCashQuoteExp_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.FormClosing
        ' mClosing is set only if no earlier handler cancelled the close. Once it is True, price
        ' updates are skipped and refresh errors are no longer reported.
        If Not e.Cancel Then
            mClosing = True
        End If
    End Sub

#End Region

#Region " Class Event Override "
    Private Sub PTQuoteGridView_SymbolComboValueChanged(sender As Object, e As ProTrader.Controls.PTGridDEView.SymbolComboEventArgs) Handles PTQuoteGridView.SymbolComboValueChanged

        ' In live mode an edit starts a new parameter GUID, re-enables ATM centring and runs a
        ' full refresh with best fit.
        If (Not mIsHistoricalData) Then
            SyncLock mSyncRoot
                mParametersGUID = Guid.NewGuid
                mCenterATMRows = True
                UpdateData(CType(Nothing, ICompanyPrices), True)
            End SyncLock
        Else
            ' In historical mode the grid is not refreshed when a symbol is changed,
            ' so wipe the row contents.
            Dim r As New ProTrader.Controls.PTGridRow
            ' A row holding only the new symbol in the cross-rate column is handed to
            ' ClearColumnData to clear the data of that row.
            r("col.cross.rate") = e.NewSymbol
            PTQuoteGridView.ClearColumnData(r)

        End If

        ' Update the form instance layout information when the user changes something in the grid.
        Me.NotifyWorkspaceChanged()
    End Sub

    ''' <summary>
    ''' Only rows whose symID cell parses as an integer are compared, so empty or null cells are
    ''' skipped. For example, symID "42" with Symbol.ID 42 returns True at the first match.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As ISymbol) As Boolean
        ' Only verify if this form is interested in the prices for currently selected symbol
        ' (currency pair).
        For rPtr As Integer = 0 To PTQuoteGridView.DataRowCount - 1
            Dim lSymID As Integer
            If Integer.TryParse(Convert.ToString(PTQuoteGridView.GetRowCellValue(rPtr, "symID")), lSymID) _
            AndAlso lSymID = Symbol.ID Then
                Return True
            End If
        Next

        Return False

    End Function
    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As ICompanyPrices)
        ' A form that has no window handle yet ignores the update.
        If Not DesignMode AndAlso Main.Main.ptApplication.running AndAlso Not Me.IsDisposed AndAlso Not mClosing Then
            If (Not Me.IsHandleCreated) Then
                Return
            End If

            UpdateData(companyPrice, False)

        End If
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' The symbol is the price's long name, or "" when no price is given. ClearBeforeMerge is
    ''' always False on this path.
    ''' </summary>
    Protected Sub UpdateData(ByRef companyPrice As ICompanyPrices, ByVal forceBestFit As Boolean)
        If Not DesignMode AndAlso Main.Main.ptApplication.running AndAlso Not Me.IsDisposed AndAlso Not mClosing Then
            If (Not Me.IsHandleCreated) Then
                Return
            End If
            Dim symbol As String = ""
            If (companyPrice IsNot Nothing) Then
                symbol = companyPrice.Prices.SymbolLongName
            End If
            UpdateData(symbol, companyPrice, False, forceBestFit)
        End If
    End Sub
    ''' <summary>
    ''' Both steps run synchronously on the calling thread, and the subclass hook runs only after
    ''' BackgroundWork returns.
    ''' </summary>
    Protected Sub UpdateData(ByVal symbol As String, ByRef companyPrice As ICompanyPrices, ByVal ClearBeforeMerge As Boolean, ByVal forceBestFit As Boolean)
        BackgroundWork(symbol, companyPrice, ClearBeforeMerge, forceBestFit)
        PostBackgroundWork(symbol, companyPrice)
    End Sub
    ' Called after normal processing is completed and form is updated.
    ' Allows sub classes to add additional processing
    Protected Overridable Sub PostBackgroundWork(ByVal symbol As String, ByRef companyPrices As ICompanyPrices)

    End Sub
    Protected Overridable Sub BackgroundWork(ByVal symbol As String, ByRef companyPrice As ICompanyPrices, ByVal ClearBeforeMerge As Boolean, ByVal forceBestFit As Boolean)
        ' Hidden forms skip the work unless best fit is forced; VisibleChanged requests an update
        ' when the form is shown again.
        If Not forceBestFit AndAlso Not Visible Then
            ' Don't waste time on hidden forms, they will get updated when they are
            ' brought into focus.
            Return
        End If

        ' Ensure correct culture in place for these otherwise we may not parse some strings 
        ' coming from the price feed (specifically 1.5 with French number setup) etc....
        With System.Threading.Thread.CurrentThread()
            .CurrentCulture = currentApplicationCulture
            .CurrentUICulture = currentApplicationUICulture
        End With

        Try

            ' With a price, only rows for that product are updated; Nothing means refresh every
            ' row.
            If (companyPrice IsNot Nothing) Then

                UpdateRowsWithPrice(companyPrice)

            Else
                SyncLock mSyncRoot

                    ' refresh all rows...... Using a list to process each symbol only once
                    Dim lstProcessedSymbols As New List(Of String)
                    ' Each distinct cross-rate text is priced once. For example, rows EUR/USD,
                    ' GBP/USD, EUR/USD cause two GetCurrentPrice calls. Because companyPrice is
                    ' ByRef, a caller's variable ends up holding the last price fetched. Symbols
                    ' without a current price are skipped.
                    For rPtr As Integer = 0 To PTQuoteGridView.RowCount - 1
                        Dim cross As String = CType(PTQuoteGridView.GetRowCellDisplayText(rPtr, "col.cross.rate"), String)
                        If Not (lstProcessedSymbols.Contains(cross)) Then
                            lstProcessedSymbols.Add(cross)
                            companyPrice = Main.Main.ptApplication.GetCurrentPrice(cross)
                            If (companyPrice IsNot Nothing) Then
                                UpdateRowsWithPrice(companyPrice)
                            End If
                        End If
                    Next
                End SyncLock
            End If


            If forceBestFit Then
                PTQuoteGridView.BestFitColumns()
            End If

        Catch ex As Exception
            ' Errors are shown only while the application runs and the form is not closing. They
            ' are never rethrown, so one bad refresh does not break the feed.
            If mApplication.running And Not mClosing Then
                ApplicationModel.AppMsgBox.DebugMsg(ex, "")
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Starts an asynchronous load for the listed symbols through the current remote connection;
    ''' PricesLoaded receives the result.
    ''' </summary>
    Private Sub LoadPricesAsync(ByVal listSymbols As List(Of String))

        Dim d As PTPricesAsync.PricesLoadedDelegate = AddressOf PricesLoaded
        Dim ptPrices As New PTPricesAsync(ApplicationModel.FxbRemoteCurrent, listSymbols, d)
        ptPrices.Start()
    End Sub
    ''' <summary>
    ''' Ignores a null result and historical mode. Each loaded price fills only matching rows whose
    ''' ask cell is Nothing, DBNull or empty text, so rows already priced by live updates keep their
    ''' values. A failure is logged, and the loop moves on to the next price.
    ''' </summary>
    Private Sub PricesLoaded(ByVal listSymbols As List(Of ICompanyPrices))
        If listSymbols Is Nothing Then
            Return
        End If
        If mIsHistoricalData Then
            Return
        End If

        For Each companyPrice As ICompanyPrices In listSymbols
            Try
                For rPtr As Integer = 0 To PTQuoteGridView.RowCount - 1
                    Dim cross As String = CType(PTQuoteGridView.GetRowCellDisplayText(rPtr, "col.cross.rate"), String)
                    If cross = companyPrice.Prices.SymbolLongName Then
                        If PTQuoteGridView.GetRowCellValue(rPtr, "col.ask") Is Nothing OrElse DBNull.Value.Equals(PTQuoteGridView.GetRowCellValue(rPtr, "col.ask")) OrElse (CType(PTQuoteGridView.GetRowCellValue(rPtr, "col.ask"), String).Length = 0) Then
                            BackgroundWork(companyPrice.Prices.SymbolLongName, companyPrice, False, False)
                        End If
                    End If
                Next
            Catch ex As Exception
                If mApplication.running And Not mClosing Then
                    ApplicationModel.Logger.WriteToLog("PTFormCashQuoteExp.PricesLoaded failed" & ex.Message, LogLevel.Warning)
                End If
            End Try

        Next
    End Sub

    ''' <summary>
    ''' Each default symbol is matched case-insensitively against the company symbols' values. The
    ''' first match adds a row showing that symbol's display text, and defaults missing from the
    ''' company list produce no row.
    ''' </summary>
    Private Sub CreateDefaultRows()
        Dim listQuotes As List(Of String)
        Select Case quoteType
            Case PTDefaultQuotes.QuoteGridTypes.Spot
                listQuotes = PTDefaultQuotes.SpotQuoteList
            Case PTDefaultQuotes.QuoteGridTypes.CFD
                listQuotes = PTDefaultQuotes.DCFDQuoteList
            Case Else
                Exit Sub
        End Select
        Try
            PTQuoteGrid.SuspendLayout()
            For Each sym As String In listQuotes
                For Each ptSym As PTListItem(Of String) In mApplication.companySymbols
                    If ptSym.value.Equals(sym, StringComparison.OrdinalIgnoreCase) Then
                        Dim r As New PTGridRow
                        r("col.cross.rate") = ptSym.display
                        PTQuoteGridView.AddData(r, False)
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        Finally
            ' Layout is resumed in Finally, so a failure part-way through still leaves the grid
            ' drawing normally.
            PTQuoteGrid.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' The culture is recaptured before the refresh, so BackgroundWork applies the new culture when
    ''' it re-prices all rows with best fit.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        currentApplicationCulture = Thread.CurrentThread.CurrentCulture
        currentApplicationUICulture = Thread.CurrentThread.CurrentUICulture
        UpdateData(CType(Nothing, ICompanyPrices), True)
        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Update currency grid
    ''' </summary>
    ''' <remarks>
    ''' Symbols that are not in the company's list are collected in a hashset, logged once
    ''' and their rows are removed from the grid.
    ''' </remarks>
    Private Sub UpdateCashGrid()

        ' The set removes duplicates. For example, two rows showing "XYZ" produce one log entry
        ' and one RemoveDataRows call.
        Dim unsupportedCurrencies As New HashSet(Of String)

        For rPtr As Integer = 0 To PTQuoteGridView.RowCount - 1
            Dim shortSymbol As String = Nothing
            Try
                Dim symbol As String = PTQuoteGridView.GetRowCellDisplayText(rPtr, "col.cross.rate")
                If symbol.Length > 0 Then
                    ' Known symbols are registered by short name through AddSymbolToRaise. Per-row
                    ' failures are swallowed so the remaining rows are still processed.
                    If (ApplicationModel.SymbolsCompany.Contains(symbol)) Then
                        shortSymbol = ApplicationModel.SymbolShortName(symbol)
                    Else
                        If unsupportedCurrencies.Add(symbol) Then
                            ' Add new symbol to known set, log only ONCE per symbol.
                            ApplicationModel.Logger.WriteToLog(String.Format("PTFormCashQuoteExp: Symbol '{0}' not in available list, removing row(s)", symbol), LogLevel.Warning)
                        End If
                    End If
                End If
                If Not String.IsNullOrEmpty(shortSymbol) Then
                    mApplication.AddSymbolToRaise(shortSymbol)
                End If
            Catch ex As Exception
                ' Many reasons for failure - possibly due to changes in price objects underneath us.
            End Try
        Next
        ' Now handle the case of unsupported products -one by one!
        If unsupportedCurrencies.Count > 0 Then
            ' Rows are removed only after the scan, so row indices used in the loop above are not
            ' shifted while it runs.
            For Each unwantedSymbol As String In unsupportedCurrencies
                Dim row As New PTGridRow
                row("col.cross.rate") = unwantedSymbol
                PTQuoteGridView.RemoveDataRows(row)
            Next
        End If

    End Sub

#End Region
    ''' <summary>
    ''' Acts only when the clicked item belongs to the grid's context menu and the menu was opened
    ''' over a row; otherwise the alert is left unchanged.
    ''' </summary>
    Private Sub PTFormCashQuoteExp_OnBeforeAddAlert(ByVal sender As System.Object, ByRef alert As ProTrader.Base.PTPriceAlert) Handles Me.OnBeforeAddAlert
        If (PTQuoteGridView.ContextMenu.Equals(CType(sender, MenuItem).Parent)) Then
            If (PTQuoteGridView.MenuShownForRowHandle = GridControl.InvalidRowHandle) Then
                Exit Sub
            End If

            Dim isBuy As Boolean = False
            ' If the ask column is focused, the alert is a buy at the ask price; any other column
            ' gives a sell at the bid price.
            If (PTQuoteGridView.FocusedColumn.FieldName = "col.ask") Then
                isBuy = True
            End If

            Dim price As Double
            If (isBuy) Then
                price = CType(StrToDouble(PTQuoteGridView.GetRowCellValue(PTQuoteGridView.MenuShownForRowHandle, "col.ask").ToString), Double)
            Else
                price = CType(StrToDouble(PTQuoteGridView.GetRowCellValue(PTQuoteGridView.MenuShownForRowHandle, "col.bid").ToString), Double)
            End If

            With alert
                .productLongName = TryCast(PTQuoteGridView.GetRowCellValue(PTQuoteGridView.MenuShownForRowHandle, "col.cross.rate"), String)
                ' The short name is looked up from the long name just read from the cross-rate
                ' cell.
                .productShortName = ApplicationModel.SymbolShortName(.productLongName)
                .isCash = True
                .isBuy = isBuy
                .price = price
            End With
        End If

    End Sub

    Private Sub PTFormCashQuoteExp_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If (Me.Visible) Then
            ' BackgroundWork skips hidden forms, so becoming visible triggers an update that
            ' carries no specific price.
            OnFormUpdatePrice(Nothing)
        End If
    End Sub
End Class
End Namespace
