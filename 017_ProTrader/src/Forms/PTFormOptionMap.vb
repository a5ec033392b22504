' Shows a grid of option quotes for the selected product, with one row per expiry and six cells
' per row: 10 and 25 delta puts, at-the-money, 25 and 10 delta calls, and a 25 delta risk
' reversal. The grid is a WPF view hosted inside this WinForms form. CreateExpiryLabels rebuilds
' the whole grid whenever the product, the language or the midpoint setting changes. Price and
' account updates are passed with BeginInvoke to the form's thread, and UpdatePrice then refreshes
' the existing cells through UpdateGrid, with rows swapped and walked under m_lock. A close
' requested while an update runs is cancelled, remembered, and replayed once the update finishes.
Imports System.Collections.ObjectModel
Imports ProTrader.Utilities
Imports MibeVanPricesInterfaces
Imports ProTrader.Base
Imports EvtaTro.ProTrader.Model.Interfaces.LoggerConstants
Imports PTPresentation.ViewModels

Namespace Forms
    Public Class PTFormOptionMap
        Inherits PTFormPrices
        Implements IOrderForm

        ''' <summary>
        ''' WPF view placed in ElementHost by OnLoadCore; its columns are cleared and re-added by
        ''' CreateExpiryLabels on every rebuild.
        ''' </summary>
        Private mMapView As PTPresentation.Views.OptionMapView
        ''' <summary>
        ''' Created at field initialisation so the constructor can bind it as the view's DataContext
        ''' and subscribe to its events before anything else runs.
        ''' </summary>
        Private mMapViewModel As OptionMapViewModel = New OptionMapViewModel()
        ''' <summary>
        ''' Overwritten for each expiry inside CreateExpiryLabels, so after a rebuild it holds the
        ''' quote row of the last expiry.
        ''' </summary>
        Private mOptionRow As PTOptionQuoteRow

        ''' <summary>
        ''' hold a reference to the ptApplication in the main app.
        ''' </summary>
        ''' <remarks></remarks>
        Protected mApplication As PTApplication = ProTrader.Main.ptApplication
        Private mProduct As String = "EC"

        ''' <summary>
        ''' Expiry list of the current symbol, taken from the application in CreateExpiryLabels at
        ''' each rebuild.
        ''' </summary>
        Private mExpiryList As List(Of Models.PTListItem(Of Models.Application.ExpiryDisplay))
        ''' <summary>
        ''' Prices for the current symbol, fetched in CreateExpiryLabels and used to look up each
        ''' expiry's quote row.
        ''' </summary>
        Protected mCurrentCompanyPrices As ICompanyPrices

        ''' <summary>
        ''' Used to track if updates are due to the Currency and Strategy
        ''' being first program defaults, as opposed to user input.
        ''' </summary>
        ''' <remarks></remarks>
        Private mUpdateStrikeParam As Boolean = False

        ''' <summary>
        ''' Looked up by the current user's ID in the constructor; its Update handler is removed
        ''' again in FormClosing.
        ''' </summary>
        Private mAccount As BridgeTraderInterfaces.IBTAccount      'holds reference to our account in BT.  Used to detect account updates.

        ''' <summary>
        ''' Keep track of the last product that (de)throttling was done on.  
        ''' </summary>
        Private mPreviousProduct As String

        ''' <summary>
        ''' Set by InitializeForm and OnLoadCore.
        ''' </summary>
        Private mIsFormInitialized As Boolean = False

        'update delegate for account updates
        Protected Delegate Sub AccountUpdateDelegate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)
        ''' <summary>
        ''' need this so that we can use invoke on our update account
        ''' </summary>
        ''' <remarks></remarks>
        Private mAccountUpdateDelegate As AccountUpdateDelegate = New AccountUpdateDelegate(AddressOf AccountUpdate)

        Private Delegate Sub AlertExceptionDelegate(ByVal exCaught As Exception)

        'and for updating the price
        Protected Delegate Sub UpdatePriceDelegate(ByRef companyPrice As ICompanyPrices, ByVal ignoreVisibility As Boolean)
        ''' <summary>
        ''' need this so that we can use invoke on our update Price
        ''' </summary>
        ''' <remarks></remarks>
        Private mUpdatePriceDelegate As UpdatePriceDelegate = New UpdatePriceDelegate(AddressOf UpdatePrice)


        ''' <summary>
        ''' Cash and option instruments searched by UpdatePriceTicks to build a quote for the
        ''' current product; rebuilt when price initialisation reaches 100.
        ''' </summary>
        Private mInstrumentList As List(Of Models.Instrument)
        ''' <summary>
        ''' True only while UpdatePrice is refreshing the grid; FormClosing checks it so the form is
        ''' not torn down in the middle of an update.
        ''' </summary>
        Protected mPTFormUpdateInProgress As Boolean = False

        ''' <summary>
        ''' Read by ProcessPendingEvents after an update finishes; when it is set, the close that
        ''' was cancelled is carried out then.
        ''' </summary>
        Protected mPendingFormCloseEvent As Boolean = False      'set to true to indicate there is a pending form close event
        ''' <summary>
        ''' Guards FormClosing so the handler removal and throttle reset run only once.
        ''' </summary>
        Protected mClosedForm As Boolean = False    'set to true when the form is cleaned up and closed.

        Private mFormShown As Boolean = False

        ''' <summary>
        ''' Serialises replacing RunRows in CreateExpiryLabels against walking it in UpdateGrid.
        ''' </summary>
        Private m_lock As New Object

#Region "Class New and disposed"

        Public Sub New()
            ' Not loaded by a workspace and not dockable.
            Me.New(False, False)
        End Sub

        Sub New(ByVal dockableWindow As Boolean)
            ' Not loaded by a workspace; dockable only as requested.
            Me.New(False, dockableWindow)
        End Sub

        ''' <summary>
        ''' When getting a balance sheet update, update this forms accounts
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub Account_OnUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)

            ' BeginInvoke needs a window handle, and posting to a disposed form would fail, so
            ' updates that arrive before the handle exists or after disposal are dropped.
            If Me.IsHandleCreated AndAlso Not Me.IsDisposed Then
                Me.BeginInvoke(mAccountUpdateDelegate, e)
            End If

        End Sub

        ''' <summary>
        ''' When getting a balance sheet update, update this forms accounts
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub AccountUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)

            ' Account updates are ignored once the application stops running or the form is
            ' closing. The reload reason, when present, is appended in parentheses to the trace
            ' message.
            If mApplication.running AndAlso Not mClosing Then
                Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("PTFormOptionMap_Account_OnUpdate{0}", If(Not String.IsNullOrEmpty(e.ReloadReason), String.Format("({0})", e.ReloadReason), "")), LogLevel.Trace)


                CreatePositionsArrays()

            End If

        End Sub

        ''' <summary>
        ''' Order matters here. The instrument list and the view model bindings must exist before
        ''' CreateExpiryLabels runs at the end, because that call builds cells that read
        ''' mInstrumentList through UpdatePriceTicks.
        ''' </summary>
        Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)

            MyBase.New(LoadedByWorkspace, dockableWindow)
            Category = workspace.FxbCategory.Unknown
            ' Kept hidden until the form is displayed.
            Me.Visible = False
            ' Add any initialization after the InitializeComponent() call.
            InitializeComponent()

            'add all of the stocks to the list.
            mInstrumentList = New List(Of Models.Instrument)()
            ' Cash instruments come first and option instruments after them; UpdatePriceTicks
            ' takes the first name match, so this order decides which one wins.
            mInstrumentList.AddRange(Models.Instrument.CashInstrumentList.ToArray())
            mInstrumentList.AddRange(Models.Instrument.OptionInstrumentList.ToArray())

            mMapView = New PTPresentation.Views.OptionMapView()
            mMapView.DataContext = mMapViewModel

            Me.Width = 500

            AddHandler mMapViewModel.ProductSelectionChanged, AddressOf OnProductSelectionChanged

            AddHandler mMapViewModel.UseMidpointForStrikeChanged, AddressOf OnUseMidpointForStrikeChanged

            ' Subscribing to this account's Update event keeps the form informed of account
            ' changes; the handler is removed in FormClosing.
            mAccount = mApplication.bridgeTrader.Accounts.GetAccount(PTUser.currentUser.ID)
            AddHandler mAccount.Update, AddressOf Account_OnUpdate

            AddHandler mApplication.OnPriceInitializationProgress, AddressOf Application_OnPriceInitializationProgress

            ' Builds the first grid for the default product selection.
            CreateExpiryLabels()

        End Sub

        ''' <summary>
        ''' Instrument lists taken in the constructor may be incomplete while prices are still
        ''' loading, so the list is rebuilt once progress reports exactly 100. Other progress values
        ''' are ignored.
        ''' </summary>
        Private Sub Application_OnPriceInitializationProgress(ByVal ptStrCaption As String, ByVal progressIncrement As Integer)
            ' A fresh list replaces the old one rather than being appended to, so the same
            ' instrument is never added twice.
            If progressIncrement = 100 Then
                'add all of the stocks to the list.
                mInstrumentList = New List(Of Models.Instrument)()
                mInstrumentList.AddRange(Models.Instrument.CashInstrumentList.ToArray())
                mInstrumentList.AddRange(Models.Instrument.OptionInstrumentList.ToArray())
            End If
        End Sub

#End Region

#Region "Class or Form Specific"

        ''' <summary>
        ''' A docked form closes through its dock window, and the FormClosing handler then does the
        ''' cleanup. An undocked form is not closed here.
        ''' </summary>
        Private Sub OnTicketViewClose(ByVal sender As System.Object, ByVal e As System.EventArgs)

            If Tag IsNot Nothing AndAlso TypeOf Tag Is FormSettings AndAlso
                   ((CType(Tag, FormSettings)).AssociatedDockWindow IsNot Nothing) Then
                'Me is a docked form. Closing is handled by the Form Close event below.
                CType(Tag, FormSettings).AssociatedDockWindow.Close()
                Exit Sub
            End If
        End Sub


        Private Sub ResetMapUI()


        End Sub

        ''' <summary>
        ''' Runs when the user picks another product in the view. It keeps live-price throttling on
        ''' only for the product being shown, then rebuilds the grid for it.
        ''' </summary>
        Private Sub OnProductSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' The designer has no application state to read.
            If DesignMode Then Exit Sub

            Try
                Cursor = Cursors.WaitCursor
                SetWindowTitle()

                'keep track of the previous product for throttleResetToDefault
                'this handles the problem with a user selecting a bunch of
                'products in a row quickly.  Ordinarily, the ThrottleResetToDefault
                'would not be called until OnProductSelectionChanged is called
                'again with a actual change in product.
                If mMapViewModel.ProductSelectedIndex < 0 Then
                    mProduct = ""
                    Exit Sub
                End If
                mProduct = Models.Products.ProductList(mMapViewModel.ProductSelectedIndex).value
                Dim companyPrice As ICompanyPrices = Nothing
                ' Passing Nothing makes UpdatePrice fetch current prices itself. It refreshes
                ' whatever rows the grid holds at this point; rows for the new product are only
                ' built by CreateExpiryLabels further down.
                UpdatePrice(companyPrice, False)
                'set to max speed (or update speed chosen by user if override is active)
                If Not (String.IsNullOrEmpty(mProduct)) Then
                    ' Removes the throttle for the newly selected product; the previous product is
                    ' restored to its default throttle just below.
                    mApplication.ThrottleRemove(mProduct)
                End If

                ' If the user selects A, then B, then C, selecting C resets B, because B was
                ' stored in mPreviousProduct when it was selected. This way no product is left
                ' unthrottled.
                If Not (String.IsNullOrEmpty(mPreviousProduct)) Then
                    mApplication.ThrottleResetToDefault(mPreviousProduct)
                End If

                'if the update was initiated by the user, then keep track of the product for throttle resetting
                mPreviousProduct = mProduct
                'Keep track of the changes which invoked and updated the form.
                mUpdateStrikeParam = True
                CreateExpiryLabels()

            Catch ex As Exception
                Cursor = Cursors.Default
                mMsgBox.ErrorMsg(ex)
            Finally
                ' Runs on success, on error and on the early exit, so the workspace always records
                ' the current selection.
                NotifyWorkspaceChanged()
                Cursor = Cursors.Default
            End Try

        End Sub

        ''' <summary>
        ''' The midpoint setting changes the text layout of every cell, so the grid is rebuilt
        ''' rather than refreshed. Errors are only logged.
        ''' </summary>
        Private Sub OnUseMidpointForStrikeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Try
                CreateExpiryLabels()
            Catch ex As Exception
                mMsgBox.LogErrorMsg(ex)
            End Try

        End Sub

#End Region


        ''' <summary>
        ''' This interface overload passes only the product and order size on, with no position.
        ''' </summary>
        Public Sub InitializeForm(ByVal operationType As Models.PTOrderOperationType, ByVal requestedPriceSpotLimit As Double, Optional ByVal product As String = "", Optional ByVal customOrderSize As Integer = 0) Implements IOrderForm.InitializeForm
            InitializeForm(operationType, product, customOrderSize, Nothing)
        End Sub

        ''' <summary>
        ''' Of the optional arguments, only the product is applied. It is written through the
        ''' Product property, which moves the view's selection before the grid is rebuilt.
        ''' </summary>
        Public Sub InitializeForm(ByVal operationType As Models.PTOrderOperationType, Optional ByVal product As String = "", Optional ByVal customOrderSize As Integer = 0, Optional ByRef position As BridgeTraderInterfaces.IBTOpenPosition = Nothing, Optional ByVal optionType As FxBPricesInterfaces.fxbOptionType = mibevanOptionType.Call, Optional ByVal strike As Double = 0, Optional ByVal tenor As String = "") Implements IOrderForm.InitializeForm
            Try
                Cursor = Cursors.WaitCursor
                'if these are set here, then they will override any values from the profile.
                'since these are options arguments, then they should only be set if the user wants them set.
                SetLanguage()

                Me.Product = product
                CreateExpiryLabels()
                mIsFormInitialized = True
            Catch ex As Exception
                mMsgBox.LogErrorMsg(ex)
            Finally
                Cursor = Cursors.Default
            End Try

        End Sub

        ''' <summary>
        ''' Skipped while closing. The grid is rebuilt because its column headers and cell titles
        ''' are read from the strings when the grid is built.
        ''' </summary>
        Public Overrides Sub UpdateLanguage()
            If Not (mClosing) Then
                SetLanguage()
                CreateExpiryLabels()
                MyBase.UpdateLanguage()

            End If
        End Sub

        ''' <summary>
        ''' Sets only the view model's checkbox captions; the column and cell text come from
        ''' CreateExpiryLabels.
        ''' </summary>
        Public Sub SetLanguage()
            mMapViewModel.ShowAxesText = mStrings.GetValue("lbl.option.map.axes")
            mMapViewModel.ShowOpenPositionsText = mStrings.GetValue("lbl.option.map.open.pos")
            mMapViewModel.ShowPendingOrdersText = mStrings.GetValue("lbl.option.map.pendings")
            mMapViewModel.UseMidpointForStrikeText = mStrings.GetValue("lbl.option.map.use.midpoint")
        End Sub

        ''' <summary>
        ''' A new form ID is taken from the workspace's main group, and the form is registered under
        ''' it with its workspace window type. The same ID is then passed to the main form, so
        ''' registration must come before display.
        ''' </summary>
        Private Sub DisplayForm() Implements IOrderForm.DisplayForm
            Dim NewFormId As Guid
            NewFormId = Main.workspace.mainGroup.GetNewFormId
            Main.workspace.mainGroup.AddForm(Me, GetType(workspace.PTWorkspaceWinOptionMap), NewFormId)

            Main.mainForm.DisplayForm(Me, NewFormId)
        End Sub

        Private Sub PTFormMapView_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed


        End Sub

        ''' <summary>
        ''' Rebuilds the grid from scratch for the selected product: one row per expiry and six
        ''' cells per row. Columns are added only while building the first row. The new rows, the
        ''' axes and the positions are then installed together under m_lock.
        ''' </summary>
        Private Sub CreateExpiryLabels()
            Try

                Dim gridRows As ObservableCollection(Of OptionMapRowViewModel) = New ObservableCollection(Of OptionMapRowViewModel)()

                ' mProduct is reset from the view's selection here, so a rebuild always follows
                ' the view even if mProduct was set elsewhere.
                mProduct = Models.Products.ProductList(mMapViewModel.ProductSelectedIndex).value
                If (String.IsNullOrEmpty(mProduct)) Then
                    Exit Sub
                End If

                ' A product with no short symbol, or a symbol with no expiry list, leaves the grid
                ' as it was.
                Dim symbol = Models.Application.ApplicationModel.SymbolShortName(mProduct)

                If symbol Is Nothing Then
                    Exit Sub
                End If

                Dim currentTenors = mApplication.ExpiryList(symbol)
                Dim counter As Integer = 0


                If currentTenors Is Nothing Then
                    Exit Sub
                End If

                ' The width is fixed, and the height is 50 per expiry plus 90. For example, 4
                ' expiries give 4 × 50 + 90 = 290.
                Dim newMapSize As Size = New Size(1050, (currentTenors.Count * 50) + 90)

                'set the height based on how many expiration labels we have.
                If Tag IsNot Nothing AndAlso TypeOf Tag Is FormSettings Then
                    Dim dockSettings As FormSettings = CType(Tag, FormSettings)
                    If dockSettings.AssociatedDockWindow IsNot Nothing AndAlso dockSettings.AssociatedDockWindow.FloatingParent IsNot Nothing AndAlso CType(dockSettings.AssociatedDockWindow, Telerik.WinControls.UI.TabPanel).TabStrip IsNot Nothing Then
                        CType(dockSettings.AssociatedDockWindow.FloatingParent, Form).ClientSize = newMapSize
                    End If
                Else
                    Me.ClientSize = newMapSize
                End If

                ' Old columns are removed first, because columns are added again while the first
                ' row is built.
                mMapView.ClearColumns()

                mExpiryList = currentTenors
                mCurrentCompanyPrices = mApplication.GetCurrentPrice(symbol)

                ' counter is 0 only for the first expiry, so the column headers are added once.
                ' Each header is added at index OptionValues.Count - 1, so the six cells land in
                ' columns 0 through 5.
                For Each tenor As Models.PTListItem(Of Models.Application.ExpiryDisplay) In currentTenors
                    Dim tenorLabel As Label = New Label

                    tenorLabel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)
                    tenorLabel.Left = 0
                    tenorLabel.BorderStyle = BorderStyle.Fixed3D
                    tenorLabel.TextAlign = ContentAlignment.TopCenter
                    tenorLabel.Text = tenor.valueObject.descriptionTitle
                    ' Only the label's text is used; it becomes the row header just below.
                    tenorLabel.Tag = counter

                    Dim optionRow = New OptionMapRowViewModel()
                    optionRow.RowHeader = tenorLabel.Text
                    optionRow.RowHeader2 = tenor.valueObject.expiryDateString

                    ' Quote row for this expiry, from which all six cells of the row draw their
                    ' quotes.
                    mOptionRow = PricesDataProvider.CurrentPTOptionQuoteRow(tenor.valueObject.tenor, mCurrentCompanyPrices)

                    'add title
                    Dim deltaStr As String = mStrings.GetValue("col.delta")
                    Dim callStr As String = mStrings.GetValue("lbl.call")
                    Dim putStr As String = mStrings.GetValue("lbl.put")
                    Dim atmShortStr As String = mStrings.GetValue("lbl.at.the.money.abbr")

                    'Add Deltas.
                    Dim quote = mOptionRow.GetOptionQuote(mibevanOptionType.Put, 1.325, False, DateTime.UtcNow)
                    quote.Delta = -0.1
                    quote.PriceData(PriceValueTypes.Ask)
                    Dim mapCell As OptionMapCellViewModel = New OptionMapCellViewModel()
                    CreateOptionMapCell(quote, mapCell)
                    ' Every cell is wired to CellButtonClick; for the risk-reversal cell that
                    ' handler exits without opening a ticket.
                    AddHandler mapCell.CellButtonClick, AddressOf CellButtonClick
                    optionRow.OptionValues.Add(mapCell)
                    If counter = 0 Then
                        mMapView.AddColumn(optionRow.OptionValues.Count - 1, "10 " & deltaStr & " " & putStr)
                    End If

                    ' The 25 delta put and 25 delta call quotes are kept in their own variables,
                    ' because the risk-reversal cell at the end of the row is built from both of
                    ' them.
                    Dim quote25Put = mOptionRow.GetOptionQuote(mibevanOptionType.Put, 1.33, False, DateTime.UtcNow)
                    quote25Put.Delta = -0.25
                    quote25Put.PriceData(PriceValueTypes.Ask)
                    mapCell = New OptionMapCellViewModel()
                    CreateOptionMapCell(quote25Put, mapCell)
                    AddHandler mapCell.CellButtonClick, AddressOf CellButtonClick
                    optionRow.OptionValues.Add(mapCell)
                    If counter = 0 Then
                        mMapView.AddColumn(optionRow.OptionValues.Count - 1, "25 " & deltaStr & " " & putStr)
                    End If

                    'Add ATM.
                    quote = mOptionRow.GetOptionQuote(mibevanOptionType.Call, 1.335, False, DateTime.UtcNow)
                    quote.Delta = 0.5
                    quote.PriceData(PriceValueTypes.Ask)
                    mapCell = New OptionMapCellViewModel()
                    CreateOptionMapCell(quote, mapCell)
                    AddHandler mapCell.CellButtonClick, AddressOf CellButtonClick
                    optionRow.OptionValues.Add(mapCell)
                    If counter = 0 Then
                        mMapView.AddColumn(optionRow.OptionValues.Count - 1, atmShortStr)
                    End If

                    'Add Deltas 25 Call.
                    Dim quote25Call = mOptionRow.GetOptionQuote(mibevanOptionType.Call, 1.34, False, DateTime.UtcNow)
                    quote25Call.Delta = 0.25
                    quote25Call.PriceData(PriceValueTypes.Ask)
                    mapCell = New OptionMapCellViewModel()
                    CreateOptionMapCell(quote25Call, mapCell)
                    AddHandler mapCell.CellButtonClick, AddressOf CellButtonClick
                    optionRow.OptionValues.Add(mapCell)
                    If counter = 0 Then
                        mMapView.AddColumn(optionRow.OptionValues.Count - 1, "25 " & deltaStr & " " & callStr)
                    End If

                    quote = mOptionRow.GetOptionQuote(mibevanOptionType.Call, 1.345, False, DateTime.UtcNow)
                    quote.Delta = 0.1
                    quote.PriceData(PriceValueTypes.Ask)
                    mapCell = New OptionMapCellViewModel()
                    CreateOptionMapCell(quote, mapCell)
                    AddHandler mapCell.CellButtonClick, AddressOf CellButtonClick
                    optionRow.OptionValues.Add(mapCell)
                    If counter = 0 Then
                        mMapView.AddColumn(optionRow.OptionValues.Count - 1, "10 " & deltaStr & " " & callStr)
                    End If

                    'Add Risk reversal.
                    quote = mOptionRow.GetOptionQuote(mibevanOptionType.Call, 1.35, False, DateTime.UtcNow)
                    quote.Delta = 0.25
                    quote.PriceData(PriceValueTypes.Ask)
                    mapCell = New OptionMapCellViewModel()
                    'this is just hack because the width is calculated automatically in the view code and this speeds up the load of the grid 
                    mapCell.Width = 165
                    ' The cell is built from the 25 delta call and 25 delta put quotes, and both
                    ' are stored on the cell; that is how UpdateGrid later tells it apart from a
                    ' single-option cell.
                    CreateRiskReversalOptionMapCell(quote25Call, quote25Put, mapCell)
                    AddHandler mapCell.CellButtonClick, AddressOf CellButtonClick
                    optionRow.OptionValues.Add(mapCell)
                    If counter = 0 Then
                        mMapView.AddColumn(optionRow.OptionValues.Count - 1, "25 " & deltaStr & " " & mStrings.GetValue("label.risk.reversal.titlecase"))
                    End If

                    gridRows.Add(optionRow)

                    counter += 1

                Next

                ' Rows are replaced and followed by the dependent steps in one locked block, so
                ' UpdateGrid never walks a half-installed set of rows.
                SyncLock m_lock
                    mMapViewModel.RunRows = gridRows
                    CreateAxes()
                    CreatePositionsArrays()
                    UpdateStyle()
                End SyncLock

            Catch ex As Exception
                mMsgBox.LogErrorMsg(ex)
            End Try

        End Sub


        ''' <summary>
        ''' Refreshes the cells of the current rows in place on each price update, without
        ''' rebuilding them. Each cell has its own Try, so one failing quote is logged while the
        ''' remaining cells still update.
        ''' </summary>
        Private Sub UpdateGrid()
            SyncLock m_lock
                For Each row As OptionMapRowViewModel In mMapViewModel.RunRows
                    For Each cell As OptionMapCellViewModel In row.OptionValues
                        Try
                            Dim quote As IOptionQuote = cell.OptionQuote
                            ' A cell whose quote was Invalid when it was built never had
                            ' OptionQuote set, so it is skipped here on every refresh.
                            If (quote IsNot Nothing) Then
                                ' Allows the quote to reuse cached data for up to 200 ms before
                                ' fetching again.
                                quote.CacheTimeout_ms = 200
                                quote.PriceData(PriceValueTypes.Bid)

                                ' A second leg marks a risk-reversal cell, which must be rebuilt
                                ' from both legs.
                                If (cell.OptionQuoteLeg2 Is Nothing) Then
                                    CreateOptionMapCell(quote, cell)
                                Else
                                    CreateRiskReversalOptionMapCell(quote, cell.OptionQuoteLeg2, cell)
                                End If

                            End If
                        Catch ex As Exception
                            mMsgBox.LogErrorMsg(ex)
                        End Try
                    Next
                Next

            End SyncLock

        End Sub

        ''' <summary>
        ''' Returns the instant halfway between the two dates, to the second. For example, 10:00:00
        ''' and 10:00:20 give a difference of 20 seconds, so 10 seconds are added to dt1, giving
        ''' 10:00:10.
        ''' </summary>
        Public Function getMidDateTime(ByVal dt1 As Date, ByVal dt2 As Date) As Date

            Dim diff As Long
            diff = DateDiff(DateInterval.Second, dt1, dt2)
            getMidDateTime = DateAdd(DateInterval.Second, diff / 2, dt1)

        End Function

        ''' <summary>
        ''' The sign of the delta is dropped, so puts and calls with the same delta get the same
        ''' position: a delta of -0.25 or 0.25 gives 0.25 × 5 × 140 + 80 = 255.
        ''' </summary>
        Public Function XPos(ByVal Delta As Double) As Double
            Return Math.Abs(Delta * 5 * 140) + 80
        End Function

        Private Sub CreatePositionsArrays()

        End Sub

        ''' <summary>
        ''' Opens an order ticket for the option behind an overlay cell. A zero quantity is treated
        ''' as a call; otherwise isPut picks put or call. The strike and expiry come from the
        ''' overlay's quote, and the quantity comes from the position.
        ''' </summary>
        Public Overridable Sub OverlayButtonClick(sender As System.Object, e As System.EventArgs)
            Try
                Dim overlayCell As OptionMapOverlayViewModel = CType(sender, OptionMapOverlayViewModel)

                If overlayCell.Quote Is Nothing Then Exit Sub

                Dim option1 = overlayCell.Quote

                Dim ticketForm = New PTFormOrderTicketView(False, True)
                Dim instrumentName = Models.Application.ApplicationModel.SymbolShortName(overlayCell.Position.Product)
                Dim optionType As mibevanOptionType
                ' A zero quantity falls back to Call before isPut is read.
                If overlayCell.Position.Quantity = 0 Then
                    optionType = mibevanOptionType.Call
                Else
                    If overlayCell.Position.isPut Then
                        optionType = mibevanOptionType.Put
                    Else
                        optionType = mibevanOptionType.Call
                    End If
                End If

                CType(ticketForm, IOrderForm).InitializeForm(Models.PTOrderOperationType.ExecuteOption, instrumentName, CInt(overlayCell.Position.Quantity), Nothing, optionType, option1.GreekData(GreekValueTypes.Strike), option1.ExpirationDate.ToString())
                CType(ticketForm, IOrderForm).DisplayForm()

            Catch ex As Exception
                mMsgBox.ErrorMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Only single-option cells open a ticket. Cells whose quote was never set and
        ''' risk-reversal cells exit early, and the ticket opens with an order size of 0.
        ''' </summary>
        Public Overridable Sub CellButtonClick(sender As System.Object, e As System.EventArgs)
            'This event creates an order ticket when a user clicks an option cell

            Try
                Dim buttonCell As OptionMapCellViewModel = CType(sender, OptionMapCellViewModel)

                If buttonCell.OptionQuote Is Nothing Then Exit Sub

                If (buttonCell.OptionQuoteLeg2 IsNot Nothing) Then
                    Exit Sub
                End If

                Dim newOption = buttonCell.OptionQuote

                Dim ticketForm = New PTFormOrderTicketView(False, True)
                Dim instrumentName = Models.Application.ApplicationModel.SymbolShortName(newOption.SymbolLongName)
                Dim optionType As mibevanOptionType
                If newOption.OptionType = FxBPricesInterfaces.fxbOptionType.Put Then
                    optionType = mibevanOptionType.Put
                Else
                    optionType = mibevanOptionType.Call
                End If

                CType(ticketForm, IOrderForm).InitializeForm(Models.PTOrderOperationType.ExecuteOption, instrumentName, 0, Nothing, optionType, newOption.GreekData(GreekValueTypes.Strike), newOption.ExpirationDate.ToString())
                CType(ticketForm, IOrderForm).DisplayForm()

            Catch ex As Exception
                ' Errors are passed to the debug message box with a fixed caption, not to the
                ' form's message box.
                Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "Error opening institutional ticket from option map")
            End Try

        End Sub

        Private Sub CreateAxes()

        End Sub

        ''' <summary>
        ''' Fills a risk-reversal cell from the call and put legs. In midpoint mode the value is
        ''' (call PercentDelta - put PercentDelta) × 100 to 2 decimals: for example 0.26 and 0.24
        ''' give 2.00. Otherwise the bid difference and the ask difference are each scaled by 100
        ''' and shown as "bid / ask". If the call leg is Invalid, the cell is left untouched.
        ''' </summary>
        Private Sub CreateRiskReversalOptionMapCell(ByRef callQuote As IOptionQuote, ByRef putQuote As IOptionQuote, ByRef cell As OptionMapCellViewModel)
            If callQuote.Status() = PriceDataStatus.Invalid Then Exit Sub

            ' Both legs are asked for data before their calculated values are read.
            callQuote.PriceData(PriceValueTypes.Bid)
            putQuote.PriceData(PriceValueTypes.Bid)

            Dim riskReversal As Double = callQuote.OptionCalcData(OptionCalcValueTypes.PercentDelta) - putQuote.OptionCalcData(OptionCalcValueTypes.PercentDelta)
            Dim bidValue As Double = callQuote.OptionCalcData(OptionCalcValueTypes.PercentDelta) - putQuote.OptionCalcData(OptionCalcValueTypes.PercentDelta)

            If mMapViewModel.UseMidpointForStrike Then
                UpdatePriceTicks(cell, riskReversal * 100, bidValue * 100, 2)
                cell.MainText = FormatNumber(riskReversal * 100, 2)
            Else
                'set midpoint to nothing
                cell.MainQuote = Nothing

                'set bid
                riskReversal = callQuote.OptionCalcData(OptionCalcValueTypes.PercentDelta, PriceValueTypes.Bid) - putQuote.OptionCalcData(OptionCalcValueTypes.PercentDelta, PriceValueTypes.Bid)
                'set ask
                bidValue = callQuote.OptionCalcData(OptionCalcValueTypes.PercentDelta, PriceValueTypes.Ask) - putQuote.OptionCalcData(OptionCalcValueTypes.PercentDelta, PriceValueTypes.Ask)
                cell.MainText = FormatNumber(riskReversal * 100, 2) & " / " & FormatNumber(bidValue * 100, 2)
            End If
            ' Storing both legs lets UpdateGrid rebuild this cell the same way on the next
            ' refresh.
            cell.OptionQuote = callQuote
            cell.OptionQuoteLeg2 = putQuote

        End Sub
        ''' <summary>
        ''' Fills a single-option cell. In midpoint mode it shows one percent delta, the mid premium
        ''' to 5 decimals (a bid of 0.01230 and an ask of 0.01250 give 0.01240) and one strike.
        ''' Otherwise it shows bid and ask pairs for all three. An Invalid quote leaves the cell
        ''' untouched, including OptionQuote.
        ''' </summary>
        Private Sub CreateOptionMapCell(ByRef optionQuote As IOptionQuote, ByRef cell As OptionMapCellViewModel)
            If optionQuote.Status() = PriceDataStatus.Invalid Then Exit Sub

            Dim bidValue As Double = optionQuote.PriceData(PriceValueTypes.Bid)
            Dim askValue As Double = optionQuote.PriceData(PriceValueTypes.Ask)
            Dim deltaMid As Double = optionQuote.GreekData(GreekValueTypes.Strike)
            Dim deltaMid2 As Double = optionQuote.GreekData(GreekValueTypes.Strike)
            Dim offerGreekSet As Double = optionQuote.OptionCalcData(OptionCalcValueTypes.PercentDelta)
            Dim bidGreekSet As Double = optionQuote.OptionCalcData(OptionCalcValueTypes.PercentDelta)

            Dim strikePriceText As String = mStrings.GetValue("lbl.strike")

            If mMapViewModel.UseMidpointForStrike Then
                ' Only midpoint mode feeds the tick quote, and the percent delta goes in as both
                ' values, rounded to 4 decimals.
                UpdatePriceTicks(cell, offerGreekSet, bidGreekSet, 4)

                cell.MainText = ProTrader.Utilities.Format.FormatPercentage(offerGreekSet)
                ' The premium is followed by the quote symbol's CCY2 code.
                cell.L1Text = FormatNumber((bidValue + askValue) / 2, 5) & " " & optionQuote.SymbolObject.CCY2
                cell.Title = strikePriceText & " " & ProTrader.Utilities.Format.FormatValueWithDecimals(deltaMid, 3)

            Else
                'set midpoint to nothing
                cell.MainQuote = Nothing

                ' Outside midpoint mode the strike is read separately for the bid and for the ask
                ' side.
                deltaMid = optionQuote.GreekData(GreekValueTypes.Strike, PriceValueTypes.Bid)
                deltaMid2 = optionQuote.GreekData(GreekValueTypes.Strike, PriceValueTypes.Ask)

                offerGreekSet = optionQuote.OptionCalcData(OptionCalcValueTypes.PercentDelta, PriceValueTypes.Bid)
                bidGreekSet = optionQuote.OptionCalcData(OptionCalcValueTypes.PercentDelta, PriceValueTypes.Ask)
                cell.MainText = ProTrader.Utilities.Format.FormatPercentage(offerGreekSet) & " / " & ProTrader.Utilities.Format.FormatPercentage(bidGreekSet)

                cell.L1Text = FormatNumber(bidValue, 5) & " / " & FormatNumber(askValue, 5) & " " & optionQuote.SymbolObject.CCY2
                cell.Title = strikePriceText & " " & ProTrader.Utilities.Format.FormatValueWithDecimals(deltaMid, 3) & " / " & ProTrader.Utilities.Format.FormatValueWithDecimals(deltaMid2, 3)
            End If

            ' Set last, so a cell whose quote was Invalid keeps whatever quote it had before.
            cell.OptionQuote = optionQuote
        End Sub


        ''' <summary>
        ''' Builds the cell's tick quote. The first value is paired with the rounded Bid of the
        ''' previous quote, and the second with its rounded Offer. With no previous quote, default
        ''' ticks are used. If no instrument matches mProduct, the cell keeps its old quote.
        ''' </summary>
        Private Sub UpdatePriceTicks(ByRef cell As OptionMapCellViewModel, ByVal bidValue As Double, ByVal askValue As Double, ByVal roundDecimals As Integer)
            Dim offerTick As Models.PriceTick = New Models.PriceTick()
            Dim bidTick As Models.PriceTick = New Models.PriceTick()

            If cell.MainQuote IsNot Nothing Then
                offerTick = New Models.PriceTick(Math.Round(cell.MainQuote.Bid.Price, roundDecimals))
                bidTick = New Models.PriceTick(Math.Round(cell.MainQuote.Offer.Price, roundDecimals))
            End If

            ' Linear search of the instrument list; the first instrument that FindName matches
            ' against mProduct is used.
            Dim instrumentItem = mInstrumentList.Find(Function(i As Models.Instrument) PTApplication.FindName(i, mProduct))
            If instrumentItem IsNot Nothing Then

                'if there is a new prices, create new tick objects
                Dim askTick As Models.PriceTick = New Models.PriceTick(Math.Round(bidValue, roundDecimals), offerTick)
                Dim bidTickNew As Models.PriceTick = New Models.PriceTick(Math.Round(askValue, roundDecimals), bidTick)

                Dim quoteRequest As Models.IQuoteRequest = Models.QuoteRequestFactory.ToBuilder(1UL).Build(instrumentItem)

                Dim quoteFactoryBuilder As Models.QuoteFactory.Builder = Models.QuoteFactory.ToBuilder(askTick, bidTickNew)
                Dim quote As Models.IQuote = quoteFactoryBuilder.Build(quoteRequest)

                cell.MainQuote = quote
            End If

        End Sub
        ''' <summary>
        ''' Three cases. A close already cancelled by another handler is left alone. A close during
        ''' a price update is cancelled and marked pending so ProcessPendingEvents can repeat it.
        ''' Otherwise handlers are removed once and the product's throttle is reset.
        ''' </summary>
        Private Sub PTFormMapView_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            If e.Cancel Then Exit Sub
            If mPTFormUpdateInProgress Then
                If Tag IsNot Nothing AndAlso TypeOf Tag Is FormSettings Then
                    ' The docking layer is told that the close was cancelled, so it keeps the dock
                    ' window.
                    CType(Tag, FormSettings).IsFormCloseCancelled = True
                End If
                e.Cancel = True
                mPendingFormCloseEvent = True
                Models.Application.ApplicationModel.Logger.WriteToLog("PTFormMapView_FormClosing_UpdateInProgress_CloseCancelled", LogLevel.Trace)
                Exit Sub
            End If
            ' Cleanup has already run, for example on a repeated close.
            If mClosedForm Then
                Exit Sub
            End If
            Try
                RemoveHandler mMapViewModel.ProductSelectionChanged, AddressOf OnProductSelectionChanged
                RemoveHandler mApplication.OnPriceInitializationProgress, AddressOf Application_OnPriceInitializationProgress
                If mAccount IsNot Nothing Then
                    RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
                End If

                'set update speed to default value.
                If Not (String.IsNullOrEmpty(mProduct)) Then
                    mApplication.ThrottleResetToDefault(mProduct)
                End If

                Cursor = Cursors.Default

            Catch ex As Exception
                Cursor = Cursors.Default
                mMsgBox.LogErrorMsg(ex)
            Finally
                Cursor = Cursors.Default

                'Close was not cancelled, so clean up the form.
                mClosedForm = True
                Models.Application.ApplicationModel.Logger.WriteToLog("PTFormMapView_FormClosing_CleanUpDone", LogLevel.Trace)

            End Try

        End Sub

        '****************************  
        '**************************** Override Region
        '****************************
#Region "Class Override Events"

        Protected Overrides ReadOnly Property DefaultTitle() As String
            Get
                Return mStrings.GetValue("title.option.map")
            End Get
        End Property

        ''' <summary>
        ''' handles initialization and startup functions when called from OnLoad.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub OnLoadCore()


            ElementHost.Child = mMapView
            AddHandler mMapView.SizeChanged, AddressOf OnTicketViewSizeChanged

            AddHandler mMapViewModel.ScrollChanged, AddressOf TicketViewScrollChanged

            Cursor = Cursors.Default
            mIsFormInitialized = True
            If Not mIsFormInitialized Then
                Dim e As New System.Exception("Order Ticket View not initialized")
                mMsgBox.LogErrorMsg(e)
                Me.Close()
            End If
        End Sub


        Private Sub OnTicketViewSizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs)


        End Sub
        ''' <summary>
        ''' Runs the height update later through the message queue rather than inside the view's
        ''' scroll handling, and only once the form has a handle.
        ''' </summary>
        Public Sub TicketViewScrollChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

            If Me.IsHandleCreated Then
                Me.BeginInvoke(New MethodInvoker(AddressOf SetWindowHeight))
            End If

        End Sub
        Private Sub SetWindowHeight()

        End Sub
        ''' <summary>
        ''' Only a symbol string exactly equal to mProduct counts, so updates for other symbols are
        ''' reported as not relevant to this form.
        ''' </summary>
        Protected Overrides Function HasSymbolForUpdate(Symbol As ISymbol) As Boolean
            If Symbol.Symbol = mProduct Then Return True
            Return False
        End Function

#End Region

#Region "Form Overrides"

        ''' <summary>
        ''' Price notifications are not applied here. They are queued to UpdatePrice on the form's
        ''' thread with ignoreVisibility False, so a hidden form skips them. Forms without a handle,
        ''' and disposed forms, are skipped too.
        ''' </summary>
        Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As ICompanyPrices)

            Try
                'see if there are any new prices for the current pair, strategy or tenor.  
                'Update old prices if there are.
                If Me.IsHandleCreated AndAlso Not Me.IsDisposed Then
                    Me.BeginInvoke(mUpdatePriceDelegate, companyPrice, False)
                End If
            Catch ex As Exception
                Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "")
            End Try

        End Sub

        ''' <summary>
        ''' Refreshes the grid when the price update concerns the current product. Nothing is done
        ''' while closing, when the application is stopped, when there is no product, or when the
        ''' form is hidden and visibility is not ignored. ByRef lets a Nothing argument be filled
        ''' with the fetched prices.
        ''' </summary>
        Public Sub UpdatePrice(ByRef companyPrice As ICompanyPrices, ByVal ignoreVisibility As Boolean)

            If mClosing OrElse Not mApplication.running Then Exit Sub
            If String.IsNullOrEmpty(mProduct) Or (Not Visible And Not ignoreVisibility) Then Exit Sub

            'check to see if we are updating the correct prices.
            If companyPrice Is Nothing OrElse companyPrice.Prices.Symbol = mProduct Then
                Try
                    ' While this flag is set, FormClosing cancels closes and marks them pending.
                    mPTFormUpdateInProgress = True

                    ' Fetched through the Product property, which reads the view's current
                    ' selection.
                    If companyPrice Is Nothing Then companyPrice = mApplication.GetCurrentPrice(Product)

                    If companyPrice IsNot Nothing Then
                        UpdateGrid()
                        If mUpdateStrikeParam Then
                            mUpdateStrikeParam = False
                        End If
                    End If

                Catch ex As Exception
                    mMsgBox.LogErrorMsg(ex)
                Finally
                    ' Cleared before pending events run, so the close that ProcessPendingEvents
                    ' may start is not cancelled again.
                    mPTFormUpdateInProgress = False
                    ProcessPendingEvents()
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Reads the selection straight from the view model, giving "" for no selection. Setting an
        ''' empty value does nothing. Otherwise the first product whose value matches is selected,
        ''' and a value that matches nothing leaves the selection unchanged.
        ''' </summary>
        Public Property Product As String
            Get
                Return If(mMapViewModel.ProductSelectedIndex < 0, "", Models.Products.ProductList(mMapViewModel.ProductSelectedIndex).value)
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then Return

                mProduct = Product

                For i As Integer = 0 To Models.Products.ProductList.Count - 1
                    If Models.Products.ProductList(i).value = value Then
                        mMapViewModel.ProductSelectedIndex = i
                        Exit For
                    End If
                Next
            End Set
        End Property

        ''' <summary>
        ''' Fetches current prices when none are given and hands them back to the caller through
        ''' ByRef. Returns the symbol, or an empty string when there are no prices.
        ''' </summary>
        Public Function GetSymbolId(ByRef companyPrice As ICompanyPrices, ByVal product As String) As String
            If companyPrice Is Nothing Then companyPrice = mApplication.GetCurrentPrice(product)
            Return If(companyPrice Is Nothing OrElse companyPrice.Prices Is Nothing, String.Empty, companyPrice.Prices.Symbol)
        End Function

        Private Sub ProcessPendingEvents()
            ' A pending close that has not run yet takes priority over order update processing.
            If mPendingFormCloseEvent And Not mClosedForm Then
                CloseDockWindow()
            Else
                ProcessPTFormOrderUpdateEvents()
            End If
        End Sub


        Private Sub ProcessPTFormOrderUpdateEvents()

        End Sub

#End Region


        ''' <summary>
        ''' Clears the cancelled flag set by FormClosing so the docking layer lets this close
        ''' through, then closes the dock window, which raises FormClosing again. This time the
        ''' update flag is clear, so the cleanup runs.
        ''' </summary>
        Private Sub CloseDockWindow()
            If Tag IsNot Nothing AndAlso TypeOf Tag Is FormSettings AndAlso
               ((CType(Tag, FormSettings)).AssociatedDockWindow IsNot Nothing) Then
                'Me is a docked form. Closing is handled by the Form Close event.
                CType(Tag, FormSettings).IsFormCloseCancelled = False
                CType(Tag, FormSettings).AssociatedDockWindow.Close()
                Models.Application.ApplicationModel.Logger.WriteToLog(Me.[GetType]().ToString() + ".CloseDockWindow", LogLevel.Trace)
            End If
        End Sub


        ''' <summary>
        ''' Fills the grid once the form is first shown. ignoreVisibility is True so the visibility
        ''' check in UpdatePrice does not block this first refresh.
        ''' </summary>
        Private Sub PTFormMapView_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
            Dim companyPrice As ICompanyPrices = Nothing
            UpdatePrice(companyPrice, True)
            mFormShown = True
        End Sub

    End Class
End Namespace
