Imports ProTrader.Config
Imports Models
Imports Models.Application
Imports ProTrader.Base
Imports ProTrader.Controls
Imports ProTrader.Utilities
Imports BridgeTraderInterfaces
Imports MibeVanPricesInterfaces
Imports LogLevel = EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel

Namespace Forms
'**************************************************************************************************************************************
'
'       Class:  PTFormOrderTicketView
'
'**************************************************************************************************************************************
Partial Public Class PTFormOrderTicketView
    Inherits PTFormPrices
    Implements ProTrader.Base.IOrderForm

    ''' <summary>
    ''' Set by ProcessMultilegOrder to the client orders id of a single-order quote just sent for
    ''' asynchronous execution, so the id of the batch in flight can be read from outside the form.
    ''' </summary>
    Public ExecutingIndicativeClientOrdersId As Guid

#Region " Private Variables "

    Public Const FORCE_TAB_MULTILEG As Boolean = False
    Public Const FORCE_TAB_CASH As Boolean = False
    Public Const FORCE_TAB_OPTIONS As Boolean = False

    ''' <summary>
    ''' Order gate: 0 means free, 1 means an order is being processed. ProcessOrder_hlpr and
    ''' ProcessMultilegOrder take it with Interlocked.Exchange. ResetFormUI, or the Finally block of
    ''' ProcessMultilegOrder, puts it back to 0. While it is 1, further buy/sell clicks return
    ''' without doing anything.
    ''' </summary>
    Private orderSyncPrimitive As Integer = 0
    Private mMAX_VALUE As Integer = 2000000000

    Private orderTicketView As PTPresentation.Views.PTTicketView
    Private orderTicketViewModel As PTPresentation.ViewModels.TicketViewModel

    Private ticketAccountsManager As PTTicketAccountsManager

    ''' <summary>
    ''' Effective operation, derived in InitializeForm. When the user's trading defaults enable
    ''' buy-and-sell, pt_buy and pt_short_sell become pt_buy_and_sell, and pt_long_sell and pt_sell
    ''' become pt_sell_and_buy. It drives the titles, button enabling, commission choice and which
    ''' PTOrder call ProcessOrderTicket makes.
    ''' </summary>
    Protected mOperation As PTOrderOperationType

    Private mUserAcc As PTConfiguration.PTAccountWorkspaces
    Protected mApplication As PTApplication = ProTrader.Main.Main.ptApplication
    Protected mCanGroupTrade As Boolean
    ''' <summary>
    ''' Current product symbol. InitializeForm overwrites the initial value with the passed product,
    ''' which may be empty. OnProductSelectionChanged and ValidOrder refresh it from the Product
    ''' property. An empty value makes UpdatePrice exit immediately.
    ''' </summary>
    Private mProduct As String = "EC"
    Private mDemoMark As String
    Private mHasOffices As Boolean
    Private mPersonText As String
    Private mOfficeText As String
    Private mPersonTooltipText As String
    Private mOfficeTooltipText As String
    Private mPersonType As BridgeTraderPersonTypes
    Private mDefaultPerson As String
    ''' <summary>
    ''' One-shot request to recompute strikes. It is set on product change, on config change and
    ''' when expiries are missing. The next UpdatePrice that gets a price clears it and calls
    ''' UpdateStrike on both options managers.
    ''' </summary>
    Private mUpdateStrikeParam As Boolean = False


    ''' <summary>
    ''' Last bid/ask captured by UpdatePrice, either from the spot price or, for options outside the
    ''' multileg tab, from the bid/ask at the selected strike. GetOrderInputData uses them as the
    ''' requested price for margin previews and for market close orders.
    ''' </summary>
    Private mLastBid As Double
    Private mLastAsk As Double

    Private mNoOfferThisExpiry As String

    ''' <summary>
    ''' These two flags work as a pair. A product change sets mEnableBuySellButtons False and
    ''' mEnableButtonsOnPriceUpdate True, which keeps the buttons disabled. The next successful
    ''' UpdatePrice flips them back and re-runs BuySellButtonEnabled, so a new product cannot be
    ''' traded before a price for it has been shown.
    ''' </summary>
    Private mEnableBuySellButtons As Boolean = True
    Private mEnableButtonsOnPriceUpdate As Boolean

    ''' <summary>
    ''' Position being closed or changed. AccountUpdate refreshes it from mAccount using
    ''' mOrderNumber. It is cleared after a successful group close or change, and after a change
    ''' result arrives in mOrder_BTLPlaceOrderStatus.
    ''' </summary>
    Private mOpenPosition As IBTOpenPosition
    Private mAtSymbol As String

    ''' <summary>
    ''' Selects the group-order paths instead of the single-account ones: group quantity validation,
    ''' SaveSizeValues, UpdateGroupOrderGrid, and group order numbers in titles.
    ''' </summary>
    Private mIsGroupOrderForm As Boolean = False

    ''' <summary>
    ''' Account whose Update event is subscribed by LoadAccount. It supplies open positions by
    ''' position number and the per-account default commissions.
    ''' </summary>
    Private mAccount As IBTAccount

    ''' <summary>
    ''' Order number of the position passed to InitializeForm. AccountUpdate uses it to fetch a
    ''' fresh copy of the position; when it is zero, no refresh happens.
    ''' </summary>
    Private mOrderNumber As Long
    Private mChangeTitle As String
    Private mCloseTitle As String
    Private mCreateTitle As String
    Private mCreateTitle_ As String
    Private mPreviousProduct As String

    Private mCommissionLbl As String

    ''' <summary>
    ''' mCommission is -1 for "no override" and is set by ValidOrder from the commission override
    ''' box. mFill is the fill price displayed on the active tab, captured by ValidOrder, and is the
    ''' reference for stop/limit checks and the requested price of executed market orders.
    ''' </summary>
    Private mInitializeControls As Boolean = True
    Private mCommission As Double
    Private mFill As Double

    ''' <summary>
    ''' Defaults until ValidOrder reads the selected tab. A market order always gets GFD, whatever
    ''' time-in-force is selected.
    ''' </summary>
    Private mOrderType As BridgeTraderOrderType = BridgeTraderOrderType.MARKET
    Private mTimeInForce As BridgeTraderTimeInForce = BridgeTraderTimeInForce.GFD

    ''' <summary>
    ''' Declared WithEvents so mOrder_BTLPlaceOrderStatus receives placement results. It is disposed
    ''' during FormClosing.
    ''' </summary>
    Private WithEvents mOrder As PTOrder = New PTOrder(ProTrader.Main.Main.ptApplication)

    Private mOptionType As mibevanOptionType = mibevanOptionType.OT_PUTCALL

    ''' <summary>
    ''' Strike passed to the TicketViewModel constructor. InitializeForm stores -99 here when the
    ''' caller passes a strike of 0.
    ''' </summary>
    Private mStrike As Double = 0
    Private mTenor As String = String.Empty

    Private mFormLoaded As Boolean = False

    ''' <summary>
    ''' Spot-limit opening: the InitializeForm overload that takes a requested price sets the flag
    ''' and price, and OnLoadCore then calls ProcessOpenAsSpotLimitOrder. Negative infinity means no
    ''' price was supplied.
    ''' </summary>
    Private mOpenAsSpotLimitOrder As Boolean = False
    Private mRequestedPriceForSpotLimit As Double = Double.NegativeInfinity
    Private mCustomOrderSize As Integer = 0

    ''' <summary>
    ''' mIsFormInitialized turns True only at the end of a successful InitializeForm, and most
    ''' public methods return early until then. mFormInitializing is True only while InitializeForm
    ''' runs.
    ''' </summary>
    Private mIsFormInitialized As Boolean = False
    Private mFormInitializing As Boolean = False

    Protected Delegate Sub AccountUpdateDelegate(ByVal e As accountUpdateEventArgs)
    Protected Delegate Sub UpdatePriceDelegate(ByRef companyPrice As ICompanyPrices, ByVal ignoreVisibility As Boolean, ByVal showErrorMsg As Boolean)
    Private mCloseForm As Boolean = False
    ''' <summary>
    ''' Delegate instances kept so BeginInvoke can marshal updates onto the form thread, and so
    ''' ProcessPTFormOrderUpdateEvents can replay deferred calls with the stored parameter arrays.
    ''' </summary>
    Private mAccountUpdateDelegate As AccountUpdateDelegate = AddressOf AccountUpdate
    Private mUpdatePriceDelegate As UpdatePriceDelegate = AddressOf UpdatePrice

    ''' <summary>
    ''' instrumentList is a snapshot of the cash and option instruments. symbolToFind is the search
    ''' key read by FindName, because List.Find accepts a one-argument predicate only.
    ''' </summary>
    Private instrumentList As List(Of Instrument)
    Private symbolToFind As String

    ''' <summary>
    ''' Set True when UpdateWithProcessOrderTicketResults finishes a result pass without an early
    ''' failure return. Exposed through IsOrderProcessed.
    ''' </summary>
    Private mProcessedOrder As Boolean = False

    Private cashTabManager As PTTicketCashTabManager
    Private optionsTabManager As PTTicketOptionsTabManager
    Private multilegOptionsTabManager As PTTicketMultilegOptionsTabManager
    ''' <summary>
    ''' SetWindowHeight resizes the window only while this is True and then clears it. Other code
    ''' sets it when the ticket view's scroll extent has changed.
    ''' </summary>
    Public IsTicketViewScrollExtentChanged As Boolean = False

    ''' <summary>
    ''' Client-area sizes in pixels chosen by SetWindowHeight. The Admin heights apply when the
    ''' account panel is visible. Multileg widths grow with the leg count: 660, 760, 880 and 1000
    ''' for one to four legs.
    ''' </summary>
    Private Const cashTabDefaultFormHeight As Integer = 430
    Private Const cashTabDefaultFormWidth As Integer = 400
    Private Const cashTabDefaultFormHeightAdmin As Integer = 500

    Private Const optionsTabDefaultFormHeight As Integer = 500
    Private Const optionsTabDefaultFormHeightAdmin As Integer = 560

    Private Const multilegTabOneLegDefaultFormHeight As Integer = 500
    Private Const multilegTabTwoLegDefaultFormHeight As Integer = 510
    Private Const multilegTabThreeLegDefaultFormHeight As Integer = 520
    Private Const multilegTabFourLegDefaultFormHeight As Integer = 540

    Private Const multilegTabOneLegDefaultFormWidth As Integer = 660
    Private Const multilegTabTwoLegDefaultFormWidth As Integer = 760
    Private Const multilegTabThreeLegDefaultFormWidth As Integer = 880
    Private Const multilegTabFourLegDefaultFormWidth As Integer = 1000

    ''' <summary>
    ''' While UpdatePrice or AccountUpdate is running, incoming updates of those kinds are recorded
    ''' here once each rather than run re-entrantly. ProcessPendingEvents replays them when the
    ''' running update finishes.
    ''' </summary>
    Protected mPendingEventList As New List(Of PTOrderFormPendingEvents)
    Protected mPTFormUpdateInProgress As Boolean = False

    Protected Enum PTOrderFormPendingEvents
        PriceUpdate
        AccountUpdate
        AccountRequestFailed
        UpdateLanguage
    End Enum

    'Objects for delegates to be called
    Protected mAccountUpdateDelegateParametersArray(0) As Object
    ''' <summary>
    ''' Arguments for the deferred calls. Only the latest arguments are kept, because each new
    ''' pending update overwrites them. The price array stores showErrorMsg as False, so a replayed
    ''' price update logs errors instead of showing them.
    ''' </summary>
    Protected mAccountRequestFailedDelegateParametersArray(1) As Object
    Protected mApplicationPriceUpdateParametersArray(2) As Object

    ''' <summary>
    ''' mPendingFormCloseEvent records a close that FormClosing refused while an update ran;
    ''' ProcessPendingEvents closes the dock window afterwards. mClosedForm makes the closing
    ''' cleanup run only once.
    ''' </summary>
    Protected mPendingFormCloseEvent As Boolean = False
    Protected mClosedForm As Boolean = False
    Private formShown As Boolean = False

#End Region

#Region " Constructors "

    'Inherit initLoadedByWorkspace
    Public Sub New()
        ' Not loaded by a workspace and not dockable.
        Me.New(False, False)
    End Sub

    'Inherit initLoadedByWorkspace
    Public Sub New(ByVal dockableWindow As Boolean)
        Me.New(False, dockableWindow)
    End Sub
    ''' <summary>
    ''' Becomes True when no price subscriptions were pending at construction, or when the price
    ''' initialization progress event reaches 100.
    ''' </summary>
    Private bSymbolsLoaded As Boolean = False
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, True)

        Category = ProTrader.workspace.FxbCategory.Unknown
        ' Starting invisible means UpdatePrice calls that do not ignore visibility return early
        ' until the form is shown.
        Me.Visible = False

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' No pending subscriptions means the instrument lists are already complete, so there is no
        ' need to wait for the progress event.
        If ProTrader.Main.Main.ptApplication.PendingSubscribeCount = 0 Then
            bSymbolsLoaded = True
        End If

        mCanGroupTrade = mApplication.CanGroupTrade
        mDefaultPerson = PTUser.currentUser.ID

        instrumentList = New List(Of Instrument)()

        ' Copied under the shared SyncRoot so the shared instrument lists are not modified while
        ' ToArray snapshots them.
        SyncLock Instrument.SyncRoot
            instrumentList.AddRange(Instrument.CashInstrumentList.ToArray())
            instrumentList.AddRange(Instrument.OptionInstrumentList.ToArray())
        End SyncLock

        ' Add any initialization after the InitializeComponent() call.
        AddHandler ProTrader.Main.Main.ptApplication.OnPriceInitializationProgress, AddressOf Application_OnPriceInitializationProgress
    End Sub

    ''' <summary>
    ''' When price initialization reports 100 percent, the instrument snapshot is rebuilt. A new
    ''' list is assigned rather than the old one cleared, so anyone holding the old list through
    ''' Instruments keeps an unchanged copy.
    ''' </summary>
    Private Sub Application_OnPriceInitializationProgress(ByVal ptStrCaption As String, ByVal progressIncrement As Integer)
        If progressIncrement = 100 Then
            bSymbolsLoaded = True

            'Update the Instrument lists
            instrumentList = New List(Of Instrument)()

            SyncLock Instrument.SyncRoot
                instrumentList.AddRange(Instrument.CashInstrumentList.ToArray())
                instrumentList.AddRange(Instrument.OptionInstrumentList.ToArray())
            End SyncLock
        End If
    End Sub
#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Initialize the form with data passed from another form
    ''' </summary>
    Public Sub InitializeForm(ByVal operationType As PTOrderOperationType, ByVal requestedPriceSpotLimit As Double, Optional ByVal product As String = "", Optional ByVal customOrderSize As Integer = 0) Implements IOrderForm.InitializeForm
        ' Marks the form to open as a spot limit order at the given price, then runs the normal
        ' initialization with no position and default option parameters.
        Me.mOpenAsSpotLimitOrder = True
        Me.mRequestedPriceForSpotLimit = requestedPriceSpotLimit
        InitializeForm(operationType, product, customOrderSize)
    End Sub

    ''' <summary>
    ''' Initialize the form with data passed from another form
    ''' </summary>
    Public Sub InitializeForm(ByVal operationType As PTOrderOperationType, Optional ByVal product As String = "", Optional ByVal customOrderSize As Integer = 0, Optional ByRef position As IBTOpenPosition = Nothing,
                             Optional ByVal optionType As mibevanOptionType = mibevanOptionType.OT_PUTCALL, Optional ByVal strike As Double = 0, Optional ByVal tenor As String = "") Implements IOrderForm.InitializeForm
        ' Order matters here. Accounts are loaded first because InitializeTicketView and
        ' SetCommission read mAccount. mOperation is derived before the view is built because the
        ' view uses it for tab visibility and lot sizes. mIsFormInitialized is set just before
        ' SetCommission, which otherwise exits early.
        Try
            mFormInitializing = True
            Me.Cursor = Cursors.WaitCursor

            ' A group form always starts on the default person's (current user's) account.
            If mIsGroupOrderForm Then
                LoadAccount(mDefaultPerson)
            End If

            mOpenPosition = position
            mProduct = product
            mCustomOrderSize = customOrderSize

            ' For a close or change, the position's order number is remembered for later refreshes
            ' and the position's own account is loaded, replacing any previous subscription.
            If Not mOpenPosition Is Nothing And Not mIsGroupOrderForm Then
                mOrderNumber = mOpenPosition.OrderNumber
                LoadAccount(mOpenPosition.AccountNumber)
            End If

            mUserAcc = ProTrader.Main.Main.config.GetAccountInfo(PTUser.currentUser)

            ' Example: with buy-and-sell enabled, a pt_short_sell request becomes pt_buy_and_sell,
            ' so BuySellButtonEnabled later enables both buttons. Any other operation, such as
            ' pt_close, passes through unchanged.
            If mUserAcc.tradingDefaults.buyAndSellEnabled Then
                If (operationType = PTOrderOperationType.pt_buy Or operationType = PTOrderOperationType.pt_short_sell) Then
                    mOperation = PTOrderOperationType.pt_buy_and_sell
                ElseIf operationType = PTOrderOperationType.pt_long_sell Or operationType = PTOrderOperationType.pt_sell Then
                    mOperation = PTOrderOperationType.pt_sell_and_buy
                Else
                    mOperation = operationType
                End If
            Else
                mOperation = operationType
            End If

            mOptionType = optionType
            mTenor = tenor

            ' A strike of 0 means "none given" and is stored as -99 before the view model is
            ' constructed with it.
            If strike = 0 Then
                mStrike = -99
            Else
                mStrike = strike
            End If

            mPersonType = BridgeTraderPersonTypes.BTPERSON_HOUSE

            ' Must run before the StrategyType assignment below, because the setter uses
            ' multilegOptionsTabManager, which is created here.
            InitializeTicketView()

            ' Buy-side openings force the CASHSPOT strategy. Close and change force it only for
            ' spot positions, and they also subscribe to workspace language changes. Sell-side
            ' openings keep the view's default strategy. The setter has an effect only when the
            ' multileg ticket is in use.
            Select Case mOperation
                Case PTOrderOperationType.pt_buy, PTOrderOperationType.pt_short_sell, PTOrderOperationType.pt_buy_and_sell
                    Me.StrategyType = PTMultiLegStrategyType.CASHSPOT
                Case PTOrderOperationType.pt_close, PTOrderOperationType.pt_change
                    If Not mOpenPosition Is Nothing AndAlso mOpenPosition.isSpot Then
                        Me.StrategyType = PTMultiLegStrategyType.CASHSPOT
                    End If
                    AddHandler ProTrader.Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
            End Select

            mIsFormInitialized = True

            SetCommission()

        Catch ex As Exception
            ' An exception leaves mIsFormInitialized False. OnLoadCore treats that as a failed
            ' initialization and arranges for the form to close when shown.
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        Finally
            mFormInitializing = False
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Sizes the window to the active tab. The height is the larger of the tab's minimum and the
    ''' view's scroll extent, plus 5. Example: cash tab, account panel hidden, scroll extent 380
    ''' gives max(430, 380) = 430, width 400, so the client size becomes 400 x 435.
    ''' </summary>
    Private Sub SetWindowHeight()
        If IsTicketViewScrollExtentChanged Then
            Dim extraHeight As Integer = 0
            Dim maxWidth As Integer = 0
            Dim minHeight As Integer = 0
            Dim minHeightAdmin As Integer = 0
            Dim currentHeight As Integer = CInt(Me.orderTicketViewModel.ScrollExtentHeight)

            ' With the account panel visible, the taller Admin minimums apply. minHeightAdmin
            ' holds the options-tab minimum, not only the admin one.
            If orderTicketViewModel.AccountsSelector.IsDisplayAccountPanelVisible Then
                minHeight = cashTabDefaultFormHeightAdmin
                minHeightAdmin = optionsTabDefaultFormHeightAdmin
            Else
                minHeight = cashTabDefaultFormHeight
                minHeightAdmin = optionsTabDefaultFormHeight
            End If

            Dim sz As System.Drawing.Size

            Select Case orderTicketViewModel.SelectedTab
                Case PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab
                    extraHeight = Math.Max(minHeight, currentHeight)
                    maxWidth = cashTabDefaultFormWidth
                Case PTPresentation.ViewModels.TicketViewModel.Tabs.MultilegOptionsTab
                    Dim numberOfLegs As Integer = 0
                    If orderTicketViewModel.MultilegOptionsTab.Legs IsNot Nothing Then
                        numberOfLegs = orderTicketViewModel.MultilegOptionsTab.Legs.Count
                    End If
                    Select Case numberOfLegs
                        ' With zero or one leg, a disabled multileg panel gets a narrow 370-pixel
                        ' layout, 40 pixels shorter than the cash minimum. SPOT adds 30 pixels of
                        ' height. Both SPOT and CASHSPOT force the width back to 370 even when
                        ' multileg is enabled.
                        Case 0, 1
                            If multilegOptionsTabManager.MultilegOptionViewModel.IsMultilegEnabled Then
                                maxWidth = multilegTabOneLegDefaultFormWidth
                                extraHeight = Math.Max(multilegTabOneLegDefaultFormHeight, currentHeight)
                            Else
                                extraHeight = Math.Max(minHeight - 40, currentHeight)
                                maxWidth = 370
                            End If
                            Dim selectedStrategyType As PTMultiLegStrategyType = multilegOptionsTabManager.MultilegOptionViewModel.SelectedStrategyType
                            Select Case selectedStrategyType
                                Case PTMultiLegStrategyType.SPOT
                                    extraHeight += 30
                            End Select
                            Select Case selectedStrategyType
                                Case PTMultiLegStrategyType.CASHSPOT, PTMultiLegStrategyType.SPOT
                                    maxWidth = 370
                            End Select
                        Case 2
                            maxWidth = multilegTabTwoLegDefaultFormWidth
                            extraHeight = Math.Max(multilegTabTwoLegDefaultFormHeight, currentHeight)
                        Case 3
                            maxWidth = multilegTabThreeLegDefaultFormWidth
                            extraHeight = Math.Max(multilegTabThreeLegDefaultFormHeight, currentHeight)
                        ' Four or more legs use the largest size.
                        Case Else
                            maxWidth = multilegTabFourLegDefaultFormWidth
                            extraHeight = Math.Max(multilegTabFourLegDefaultFormHeight, currentHeight)
                    End Select
                Case PTPresentation.ViewModels.TicketViewModel.Tabs.OptionsTab
                    extraHeight = Math.Max(minHeightAdmin, currentHeight)
                    maxWidth = cashTabDefaultFormWidth
            End Select

            sz = New System.Drawing.Size(maxWidth, extraHeight + 5)

            ' A FormSettings tag means the form lives in a dock window. When floating, the
            ' floating parent form is resized, but only if the dock window has a tab strip. Forms
            ' docked in a tab, or tagged but not docked, are left to the dock layout. Untagged
            ' forms are resized directly.
            Dim windowSet = TryCast(Me.Tag, FormSettings)
            If windowSet IsNot Nothing Then
                ' this is a Form in a Floating DockWindow
                Dim hostDocWindow = windowSet.AssociatedDockWindow
                If hostDocWindow IsNot Nothing AndAlso hostDocWindow.FloatingParent IsNot Nothing Then
                    If hostDocWindow.TabStrip IsNot Nothing Then
                        CType(hostDocWindow.FloatingParent, Form).ClientSize = sz
                    End If
                ElseIf hostDocWindow IsNot Nothing Then
                    ' this is a Form in a DockTab
                Else
                    ' Form is not docked
                End If
            Else
                Me.ClientSize = sz
            End If
            ' Cleared so later calls leave the size alone until another scroll-extent change is
            ' flagged.
            Me.IsTicketViewScrollExtentChanged = False
        End If
        ' Runs on every call, including calls that do not resize.
        Me.orderTicketViewModel.IsScrollBarVisbilityAuto = True
    End Sub

    ''' <summary>
    ''' Convenience wrapper that passes no arguments to InvokeDelegateOnUIThread.
    ''' </summary>
    Public Sub InvokeActionOnUIThread(ByRef uiAction As System.Action, Optional ByRef doAsync As Boolean = False)
        InvokeDelegateOnUIThread(uiAction, doAsync)
    End Sub

    ''' <summary>
    ''' Runs the delegate on the WPF view's dispatcher thread. From another thread it either blocks
    ''' with Invoke or queues with BeginInvoke, depending on doAsync. On the dispatcher thread, or
    ''' with no dispatcher, it calls DynamicInvoke directly. The view must already exist, which
    ''' InitializeTicketView guarantees.
    ''' </summary>
    Public Sub InvokeDelegateOnUIThread(ByVal uiAction As [Delegate], ByVal doAsync As Boolean, ByVal ParamArray args() As Object)
        Dim uiThreadDispatcher As System.Windows.Threading.Dispatcher = orderTicketView.Dispatcher
        If Not uiThreadDispatcher Is Nothing AndAlso Not uiThreadDispatcher.CheckAccess() Then
            If doAsync Then
                uiThreadDispatcher.BeginInvoke(uiAction, System.Windows.Threading.DispatcherPriority.Normal, args)
            Else
                uiThreadDispatcher.Invoke(uiAction, System.Windows.Threading.DispatcherPriority.Normal, args)
            End If
        Else
            uiAction.DynamicInvoke(args)
        End If
    End Sub

    ''' <summary>
    ''' Marks all three tab managers at once. BuySellButtonEnabled and EnableOrderButtonsCore refuse
    ''' to re-enable buttons while any of these flags is set.
    ''' </summary>
    Public Sub EnableOrderInProgressFlag(ByVal enable As Boolean)
        cashTabManager.IsOrderInProgress = enable
        optionsTabManager.IsOrderInProgress = enable
        multilegOptionsTabManager.IsOrderInProgress = enable
    End Sub

    Public Sub EnableOrderButtons(ByVal enable As Boolean)
        ' Always marshalled synchronously onto the view's thread, because the button properties
        ' belong to the WPF view model.
        InvokeDelegateOnUIThread(New System.Action(Of Boolean)(AddressOf EnableOrderButtonsCore), False, enable)
    End Sub

    Private Sub EnableOrderButtonsCore(ByVal enable As Boolean)
        ' By operator precedence this reads "Not enable Or (no manager has an order in progress)".
        ' Disabling therefore always applies, while enabling is ignored during an order.
        ' Afterwards WPF is asked asynchronously to re-query command CanExecute so the button
        ' states refresh.
        If Not enable Or Not cashTabManager.IsOrderInProgress And Not optionsTabManager.IsOrderInProgress _
         And Not multilegOptionsTabManager.IsOrderInProgress Then
            orderTicketViewModel.CashTab.IsBuyButtonEnabled = enable
            orderTicketViewModel.CashTab.IsSellButtonEnabled = enable
            orderTicketViewModel.OptionsTab.IsBuyButtonEnabled = enable
            orderTicketViewModel.OptionsTab.IsSellButtonEnabled = enable
            orderTicketViewModel.MultilegOptionsTab.IsBuyButtonEnabled = enable
            orderTicketViewModel.MultilegOptionsTab.IsSellButtonEnabled = enable
            InvokeActionOnUIThread(New System.Action(AddressOf System.Windows.Input.CommandManager.InvalidateRequerySuggested), True)
        End If
    End Sub

    ''' <summary>
    ''' Single-order buy/sell entry points: both go through the gated ProcessOrder_hlpr with the
    ''' side fixed.
    ''' </summary>
    Public Sub ProcessOrderBuy(orderMethod As PTOrder.orderMethods)
        ProcessOrder_hlpr(BridgeTraderBuyIndicator.BUY, orderMethod)
    End Sub
    Public Sub ProcessOrderSell(orderMethod As PTOrder.orderMethods)
        ProcessOrder_hlpr(BridgeTraderBuyIndicator.SELL, orderMethod)
    End Sub

    ''' <summary>
    ''' Multileg entry points. The overloads taking orderQuote execute an already built order set
    ''' instead of building one from the multileg tab.
    ''' </summary>
    Public Function ProcessMultilegOrderBuy() As Boolean
        Return ProcessMultilegOrder(BridgeTraderBuyIndicator.BUY)
    End Function

    Public Function ProcessMultilegOrderBuy(ByRef orderQuote As IOrders) As Boolean
        Return ProcessMultilegOrder(BridgeTraderBuyIndicator.BUY, orderQuote)
    End Function

    Public Function ProcessMultilegOrderSell() As Boolean
        Return ProcessMultilegOrder(BridgeTraderBuyIndicator.SELL)
    End Function

    Public Function ProcessMultilegOrderSell(ByRef orderQuote As IOrders) As Boolean
        Return ProcessMultilegOrder(BridgeTraderBuyIndicator.SELL, orderQuote)
    End Function

    ''' <summary>
    ''' Returns False at once if another order holds the gate. Otherwise it disables the buttons,
    ''' then either executes the given orders or builds them from the multileg tab. A one-order
    ''' quote is executed asynchronously, and a larger quote is handed to a result form. The Finally
    ''' block releases the gate itself, rather than through ResetFormUI.
    ''' </summary>
    Private Function ProcessMultilegOrder(ByRef buyOrSell As BridgeTraderBuyIndicator, Optional ByRef orders As IOrders = Nothing) As Boolean
        Dim bIsSuccess As Boolean = False
        Dim bIsInitialValidationSucess As Boolean = False

        ' Exchange returns the previous value, so only the caller that saw 0 proceeds; concurrent
        ' callers see 1 and skip the whole block.
        If Threading.Interlocked.Exchange(orderSyncPrimitive, 1) = 0 Then '' Use the value 1 to signal that this block of code has been taken
            Dim validOrder As Boolean = True
            Try
                Dim ptEx As Exception = Nothing
                Try
                    EnableOrderInProgressFlag(True)
                    EnableOrderButtons(False)

                    ' No input validation happens on this path; validOrder stays True.
                    validOrder = True         ' We always have only valid order input... no more VALIDATION.

                    If validOrder Then
                        Me.Refresh()
                    End If
                Catch ptExLocalVar As Exception
                    ptEx = ptExLocalVar
                End Try

                If ptEx Is Nothing AndAlso validOrder Then
                    If orders IsNot Nothing Then
                        ProTrader.Main.Main.ptApplication.bridgeTrader.ExecuteAsync(orders)
                        bIsSuccess = True
                    Else
                        ' Returns Nothing when no strategy is selected, and an empty set when no
                        ' leg produced an order. Both leave bIsSuccess False, so the Finally block
                        ' re-enables the buttons.
                        Dim orderQuote As IOrders = Me.GetMultilegOrderInputData(buyOrSell)

                        If orderQuote IsNot Nothing Then
                            ' A single order is sent asynchronously and its client orders id
                            ' recorded. More than one order opens a result form owned by this form
                            ' instead of executing here, and bIsInitialValidationSucess makes the
                            ' Finally block re-enable the buttons straight away.
                            If orderQuote.Count = 1 Then
                                ' in case of Single Leg Indicative Quote, execute like a single order in Single Order Ticket
                                ExecutingIndicativeClientOrdersId = orderQuote.ClientOrdersID
                                ProTrader.Main.Main.ptApplication.bridgeTrader.ExecuteAsync(orderQuote)
                                bIsSuccess = True
                            ElseIf orderQuote.Count > 0 Then
                                Dim ResultFrm As New PTFormOrderResult(False, False, orderQuote, False, PTOrder.orderMethods.option_ticket, "")
                                If ResultFrm IsNot Nothing Then
                                    ResultFrm.Owner = Me
                                    ResultFrm.StartPosition = FormStartPosition.CenterScreen
                                    ResultFrm.Show()
                                End If
                                bIsInitialValidationSucess = True
                                bIsSuccess = True
                            End If
                        End If
                    End If
                ElseIf ptEx IsNot Nothing Then
                    mMsgBox.ErrorMsg(ptEx)
                End If
            Catch ex As Exception
                Me.AlertException(ex)
            Finally
                ' Only the path with the gate still at 1 restores the cursor and releases it. When
                ' a single order was sent asynchronously and succeeded, the in-progress flags and
                ' disabled buttons are left as they are.
                If validOrder = False Then
                    ' Most Order Tickets go to Form Reset as soon as it starts processing Order,
                    ' Or else they needs reset after something fails.
                    Me.ResetForm()
                Else
                    ' Reset Form only here if order is not Process successfully
                    ' And Form NOT reset yet, because of Concurrency
                    Select Case Threading.Interlocked.Read(CLng(Me.orderSyncPrimitive))
                        ' This condition inside Case, help at 2 level of concurrency
                        Case 1
                            ' Only process onece after Flag is Reset
                            Me.Cursor = Cursors.Default
                            If bIsInitialValidationSucess Or Not bIsSuccess Then
                                EnableOrderInProgressFlag(False)
                                BuySellButtonEnabled()
                            End If

                            Threading.Interlocked.Exchange(Me.orderSyncPrimitive, 0) '' Release the lock
                    End Select
                End If
            End Try
        End If
        Return bIsSuccess
    End Function

    Private Sub ProcessOrder_hlpr(buyOrSell As BridgeTraderBuyIndicator, orderMethod As PTOrder.orderMethods)
        ' Takes the same gate as the multileg path. On an invalid order or an exception, ResetForm
        ' runs, and ResetFormUI releases the gate. After a successful PlaceAnOrder the gate stays
        ' held until the result handling calls ResetForm.
        If Threading.Interlocked.Exchange(Me.orderSyncPrimitive, 1) = 0 Then '' Use the value 1 to signal that this block of code has been taken
            Dim validOrder As Boolean = True
            Try
                Dim ptEx As Exception = Nothing
                Try
                    EnableOrderInProgressFlag(True)
                    EnableOrderButtons(False)
                    ' Validation shows its own error messages (byPassErrors False) and also sets
                    ' mFill, mOrderType, mTimeInForce, mCommission and mProduct, which
                    ' PlaceAnOrder relies on.
                    validOrder = Me.ValidOrder((buyOrSell = BridgeTraderBuyIndicator.BUY), False)

                    If validOrder Then
                        Me.Refresh()
                    End If
                Catch ptExLocalVar As Exception
                    validOrder = False
                    ptEx = ptExLocalVar
                End Try

                If ptEx Is Nothing AndAlso validOrder Then
                    ' Executes for real; the outcome arrives later through
                    ' mOrder_BTLPlaceOrderStatus.
                    PlaceAnOrder(buyOrSell, True, orderMethod)
                ElseIf ptEx IsNot Nothing Then
                    mMsgBox.ErrorMsg(ptEx)
                End If

            Catch ex As Exception
                validOrder = False
                Me.AlertException(ex)
            Finally
                If validOrder = False Then
                    ' Most Order Tickets go to Form Reset as soon as it starts processing Order,
                    ' Or else they needs reset after something fails.
                    Me.ResetForm()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Besides the base alert, the localized status token is shown in the ticket's status line.
    ''' </summary>
    Protected Overrides Sub AlertExceptionUI(ByVal statusToken As String, ByVal exCaught As Exception)
        MyBase.AlertExceptionUI(statusToken, exCaught)
        orderTicketViewModel.Status = mStrings.GetValue(statusToken)
    End Sub

    ''' <summary>
    ''' Acts only while the gate is 1: base reset, clear in-progress flags, recompute buttons, then
    ''' release. A second ResetForm after the release does nothing, so overlapping failure and
    ''' result paths do not reset twice.
    ''' </summary>
    Protected Overrides Sub ResetFormUI()
        Select Case Threading.Interlocked.Read(CLng(Me.orderSyncPrimitive))
            Case 1
                MyBase.ResetFormUI()
                EnableOrderInProgressFlag(False)
                BuySellButtonEnabled()
                Threading.Interlocked.Exchange(Me.orderSyncPrimitive, 0)
        End Select
    End Sub

    ''' <summary>
    ''' Reacts to a product selection. It refreshes the title, stores the new product, disables the
    ''' buttons until a price arrives, updates each visible tab manager and requests a price. It
    ''' then removes price throttling for the new product and restores default throttling for the
    ''' previous one. The workspace is notified even if something fails.
    ''' </summary>
    Private Sub OnProductSelectionChanged(sender As Object, e As EventArgs)
        If DesignMode Then Exit Sub

        Try
            Me.Cursor = Cursors.WaitCursor
            SetWindowTitle()

            ' A negative index means no product is selected; mProduct becomes empty and nothing
            ' else is updated.
            If orderTicketViewModel.ProductSelectedIndex < 0 Then
                mProduct = String.Empty
            Else
                If mEnableBuySellButtons Then
                    mEnableBuySellButtons = False
                    mEnableButtonsOnPriceUpdate = True
                End If

                BuySellButtonEnabled()

                orderTicketViewModel.Status = String.Empty

                mProduct = Product

                cashTabManager.UpdateOnProductChange()

                ' A call made by this form itself (during InitializeTicketView) passes True to the
                ' option managers; view-model events pass False.
                If Not sender Is Nothing AndAlso TypeOf sender Is PTFormOrderTicketView Then
                    If orderTicketViewModel.IsOptionsTabVisible Then
                        optionsTabManager.UpdateOnProductChange(True)
                    End If
                    If orderTicketViewModel.IsMultilegOptionsTabVisible Then
                        multilegOptionsTabManager.UpdateOnProductChange(True)
                    End If
                Else
                    If orderTicketViewModel.IsOptionsTabVisible Then
                        optionsTabManager.UpdateOnProductChange(False)
                    End If
                    If orderTicketViewModel.IsMultilegOptionsTabVisible Then
                        multilegOptionsTabManager.UpdateOnProductChange(False)
                    End If
                End If
                ' Asks for the current price. While the form is still invisible this returns
                ' immediately, because visibility is not ignored; the Shown handler repeats the
                ' request with ignoreVisibility True.
                UpdatePrice(Nothing, False, True)

                If mProduct IsNot Nothing AndAlso mProduct.Length > 0 Then
                    ProTrader.Main.Main.ptApplication.ThrottleRemove(mProduct)
                End If

                If mPreviousProduct IsNot Nothing AndAlso mPreviousProduct.Length > 0 Then
                    ProTrader.Main.Main.ptApplication.ThrottleResetToDefault(mPreviousProduct)
                End If

                mPreviousProduct = mProduct

                'Setting this to force the correct Sprd Strike, Hedge, Cost values to show
                mUpdateStrikeParam = True
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            NotifyWorkspaceChanged()
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub OnStrategyChanged(sender As Object, e As EventArgs)
        If DesignMode Then Exit Sub

        NotifyWorkspaceChanged()
    End Sub

    Public Sub SetUseDeltaForStrike()
        multilegOptionsTabManager.MultilegOptionViewModel.UseDeltaForStrike = True
    End Sub

    ''' <summary>
    ''' Skipped while closing. The per-tab manager updates run only after initialization; the base
    ''' class update runs last.
    ''' </summary>
    Public Overrides Sub UpdateLanguage()
        If mClosing Then
            Exit Sub
        End If

        SetLanguage()

        If mIsFormInitialized Then
            cashTabManager.UpdateLanguage()
            optionsTabManager.UpdateLanguage()
            multilegOptionsTabManager.UpdateLanguage()
        End If

        MyBase.UpdateLanguage()
    End Sub

    ''' <summary>
    ''' Reloads the cached localized strings (the at symbol, commission label and no-offer text) and
    ''' the title strings from the current language.
    ''' </summary>
    Public Sub SetLanguage()
        cashTabManager.SetLanguage()
        optionsTabManager.SetLanguage()
        multilegOptionsTabManager.SetLanguage()

        mAtSymbol = mStrings.GetValue("lbl.at.symbol")
        mCommissionLbl = mStrings.GetValue("lbl.commission")
        mNoOfferThisExpiry = mStrings.GetValue("no.offer.this.expiry")

        SetTitleStrings()
    End Sub
    ''' <summary>
    ''' Runs once from OnLoadCore. With a finite requested price and a buy-side operation, it
    ''' selects the cash tab's order type at index 2 and pre-fills the requested price. Sell-side
    ''' operations are left unchanged.
    ''' </summary>
    Private Sub ProcessOpenAsSpotLimitOrder()
        If Double.IsInfinity(mRequestedPriceForSpotLimit) Then
            Exit Sub
        End If

        If mOperation = PTOrderOperationType.pt_buy OrElse
               mOperation = PTOrderOperationType.pt_short_sell OrElse
               mOperation = PTOrderOperationType.pt_buy_and_sell Then
            orderTicketViewModel.CashTab.OrderTypeSelectedIndex = 2
            orderTicketViewModel.CashTab.RequestedPrice = CDec(mRequestedPriceForSpotLimit)
        End If
    End Sub

    ''' <summary>
    ''' Refreshes all tabs from a price. It exits when closing, not running, not initialized,
    ''' without a product, or invisible (unless ignoreVisibility is set). A price for another symbol
    ''' is ignored, and Nothing means "fetch the current price". It does not nest: a call made
    ''' during another update is deferred and replayed afterwards.
    ''' </summary>
    Public Sub UpdatePrice(ByRef companyPrice As MibeVanPricesInterfaces.ICompanyPrices, ByVal ignoreVisibility As Boolean, ByVal showErrorMsg As Boolean)
        If mClosing OrElse mApplication.running = False OrElse mIsFormInitialized = False OrElse (String.IsNullOrEmpty(mProduct) Or (Me.Visible = False And ignoreVisibility = False)) Then
            Exit Sub
        End If

        If companyPrice Is Nothing OrElse companyPrice.Prices.Symbol.Equals(mProduct) Then
            ' On the cash tab with no order type selected nothing is done, because the steps below
            ' read SelectedOrderType.valueObject.
            If orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab And orderTicketViewModel.CashTab.SelectedOrderType Is Nothing Then
            Else
                ' Re-entrant call: the price update is recorded once in the pending list and its
                ' arguments stored, overwriting older ones, then replayed from the Finally block
                ' of the running update.
                If mPTFormUpdateInProgress Then
                    If Not mPendingEventList.Contains(PTOrderFormPendingEvents.PriceUpdate) Then
                        mPendingEventList.Add(PTOrderFormPendingEvents.PriceUpdate)
                        ApplicationModel.Logger.WriteToLog("PTFormOrderTicketView.PriceUpdate_Pending", LogLevel.Info)
                    End If

                    mApplicationPriceUpdateParametersArray(0) = companyPrice
                    mApplicationPriceUpdateParametersArray(1) = ignoreVisibility
                    mApplicationPriceUpdateParametersArray(2) = False

                    Exit Sub
                End If

                Try
                    mPTFormUpdateInProgress = True
                    Dim prices As MibeVanPricesInterfaces.IPrices
                    If companyPrice Is Nothing Then
                        ' Uses the product currently selected in the view rather than mProduct.
                        companyPrice = mApplication.GetCurrentPrice(Me.Product)
                    End If

                    If Not companyPrice Is Nothing Then
                        prices = companyPrice.Prices
                        cashTabManager.UpdateCashTabQuoteControl(companyPrice)
                        ' With no option expiries loaded yet (and not closing), expiries are
                        ' reloaded on both option managers and strikes are flagged for
                        ' recomputation just below.
                        If (orderTicketViewModel.OptionsTab.OptionsExpiriesCollection Is Nothing OrElse orderTicketViewModel.OptionsTab.OptionsExpiriesCollection.Count = 0) And (Not mOperation = PTOrderOperationType.pt_close) Then
                            'Setting this to force the correct Sprd Strike, Hedge, Cost values to show
                            mUpdateStrikeParam = True

                            If Not optionsTabManager Is Nothing Then
                                optionsTabManager.UpdateExpiry()
                            End If
                            If Not multilegOptionsTabManager Is Nothing Then
                                multilegOptionsTabManager.UpdateExpiry()
                            End If
                        End If

                        If mUpdateStrikeParam Then
                            mUpdateStrikeParam = False

                            optionsTabManager.UpdateStrike(False, showErrorMsg)
                            multilegOptionsTabManager.UpdateStrike(False, showErrorMsg)
                        End If

                        ' For options, bid/ask come from the selected strike, except on the
                        ' multileg tab, where the previous values are kept. For spot they come
                        ' straight from the price data.
                        If optionsTabManager.IsOption OrElse multilegOptionsTabManager.IsOption Then
                            If orderTicketViewModel.SelectedTab <> PTPresentation.ViewModels.TicketViewModel.Tabs.MultilegOptionsTab Then
                                optionsTabManager.GetBidAndAskFromStrike(companyPrice, mLastBid, mLastAsk)
                            End If
                        Else
                            mLastBid = prices.PriceData(MibeVanPricesInterfaces.PriceValueTypes.Bid)
                            mLastAsk = prices.PriceData(MibeVanPricesInterfaces.PriceValueTypes.Ask)
                        End If

                        optionsTabManager.CostSummaryMarginUpdateOnPriceUpdate = True
                        optionsTabManager.UpdateCostSummary()
                        multilegOptionsTabManager.CostSummaryMarginUpdateOnPriceUpdate = True
                        multilegOptionsTabManager.UpdateCostSummary()

                        ' Outside the multileg ticket, a missing offer for the expiry or an
                        ' invalid bid/ask disables the option buttons and shows the no-offer
                        ' status. Otherwise the buttons are re-validated, market-order texts and
                        ' quotes refreshed, and a stale no-offer status cleared, leaving any other
                        ' status alone.
                        If Not ProTrader.Main.Main.ptApplication.UseMultiLegTicket And (optionsTabManager.thereIsNoOfferThisExpiry OrElse optionsTabManager.InvalidBidAsk) Then
                            optionsTabManager.ValidBidOffer(False)
                            multilegOptionsTabManager.ValidBidOffer(False)
                            orderTicketViewModel.Status = mNoOfferThisExpiry
                        Else
                            optionsTabManager.ValidBidOffer(True)
                            multilegOptionsTabManager.ValidBidOffer(True)

                            ' Both the cash and options tabs must have a selected order type here,
                            ' or reading valueObject throws and the error is reported below.
                            Dim cashOderType As BridgeTraderOrderType = orderTicketViewModel.CashTab.SelectedOrderType.valueObject
                            If cashOderType = BridgeTraderOrderType.MARKET Then
                                cashTabManager.UpdateBuySellButtonText()
                            End If
                            cashTabManager.CostSummaryMarginUpdateOnPriceUpdate = True
                            cashTabManager.UpdateCostSummary()

                            Dim optionsTabOrderType As BridgeTraderOrderType = orderTicketViewModel.OptionsTab.SelectedOrderType.valueObject
                            If optionsTabOrderType = BridgeTraderOrderType.MARKET Then
                                optionsTabManager.UpdateBuySellButtonText()
                                optionsTabManager.UpdateOptionsTabQuote()
                                multilegOptionsTabManager.UpdateBuySellButtonText()
                                multilegOptionsTabManager.UpdateOptionsTabQuote()
                            End If
                            If orderTicketViewModel.Status = mNoOfferThisExpiry Then
                                orderTicketViewModel.Status = String.Empty
                            End If
                        End If

                        ' Completes the product-change handshake: the first successful price after
                        ' a product switch re-enables the buttons.
                        If Not mEnableBuySellButtons And mEnableButtonsOnPriceUpdate Then
                            mEnableButtonsOnPriceUpdate = False
                            mEnableBuySellButtons = True
                            BuySellButtonEnabled()
                        End If
                    End If

                Catch ex As Exception
                    ' showErrorMsg chooses between a visible error dialog and a log entry.
                    If showErrorMsg Then
                        mMsgBox.ErrorMsg(ex)
                    Else
                        mMsgBox.LogErrorMsg(ex)
                    End If
                Finally
                    mPTFormUpdateInProgress = False
                    ' Cleared before replay so replayed updates are not deferred again.
                    ProcessPendingEvents()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recomputes buy/sell availability on every tab. It runs on the form thread, does nothing
    ''' during an order, and disables everything while waiting for a product's first price. Example
    ''' close: a long position (isBuy) of 5 gives sell enabled and buy disabled. Any tab with a lot
    ''' size under 1 disables both.
    ''' </summary>
    Public Sub BuySellButtonEnabled()
        If mIsFormInitialized = False Then
            Exit Sub
        End If

        If Me.IsHandleCreated AndAlso Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(AddressOf BuySellButtonEnabled))
        Else
            Try
                If cashTabManager.IsOrderInProgress OrElse multilegOptionsTabManager.IsOrderInProgress OrElse optionsTabManager.IsOrderInProgress Then
                    Exit Sub
                End If

                If mEnableBuySellButtons = False Then
                    EnableOrderButtons(False)
                    Exit Sub
                End If

                Dim enableBuy As Boolean = False
                Dim enableSell As Boolean = False

                ' Closing trades against the position, so only the opposite side is enabled, and
                ' only when the position still has quantity.
                If Me.OperationType = PTOrderOperationType.pt_close Then

                    '' Are there valid position attached to this order form if Close
                    enableBuy = mOpenPosition IsNot Nothing AndAlso (Not mOpenPosition.isBuy And mOpenPosition.Quantity > 0)
                    enableSell = mOpenPosition IsNot Nothing AndAlso (Not mOpenPosition.isSell And mOpenPosition.Quantity > 0)
                    If orderTicketViewModel.CashTab.LotSize < 1 OrElse orderTicketViewModel.OptionsTab.LotSize < 1 OrElse orderTicketViewModel.MultilegOptionsTab.LotSize < 1 Then
                        enableBuy = False
                        enableSell = False
                    End If

                    orderTicketViewModel.CashTab.IsBuyButtonEnabled = enableBuy
                    orderTicketViewModel.CashTab.IsSellButtonEnabled = enableSell

                    If optionsTabManager.thereIsNoOfferThisExpiry OrElse optionsTabManager.InvalidBidAsk Then
                        optionsTabManager.ValidBidOffer(False)
                        multilegOptionsTabManager.ValidBidOffer(False)
                    Else
                        orderTicketViewModel.OptionsTab.IsBuyButtonEnabled = enableBuy
                        orderTicketViewModel.OptionsTab.IsSellButtonEnabled = enableSell
                        orderTicketViewModel.MultilegOptionsTab.IsBuyButtonEnabled = enableBuy
                        orderTicketViewModel.MultilegOptionsTab.IsSellButtonEnabled = enableSell
                    End If
                ElseIf Me.OperationType = PTOrderOperationType.pt_change Then
                    enableBuy = mOpenPosition IsNot Nothing AndAlso mOpenPosition.isBuy
                    enableSell = mOpenPosition IsNot Nothing AndAlso mOpenPosition.isSell

                    orderTicketViewModel.CashTab.IsBuyButtonEnabled = enableBuy
                    orderTicketViewModel.CashTab.IsSellButtonEnabled = enableSell

                    If optionsTabManager.thereIsNoOfferThisExpiry OrElse optionsTabManager.InvalidBidAsk Then
                        optionsTabManager.ValidBidOffer(False)
                        multilegOptionsTabManager.ValidBidOffer(False)
                    Else
                        orderTicketViewModel.OptionsTab.IsBuyButtonEnabled = enableBuy
                        orderTicketViewModel.OptionsTab.IsSellButtonEnabled = enableSell
                        orderTicketViewModel.MultilegOptionsTab.IsBuyButtonEnabled = enableBuy
                        orderTicketViewModel.MultilegOptionsTab.IsSellButtonEnabled = enableSell
                    End If
                Else
                    ' Opening operations. pt_buy gives buy only; pt_sell gives sell only.
                    ' pt_buy_and_sell, pt_sell_and_buy and pt_price_quote give both, because
                    ' IsBuyOrSell is True. pt_long_sell reports IsBuy True here, so it enables buy
                    ' only.
                    enableBuy = Me.IsBuy Or Me.IsBuyOrSell
                    enableSell = Not Me.IsBuy Or Me.IsBuyOrSell

                    orderTicketViewModel.CashTab.IsBuyButtonEnabled = enableBuy
                    orderTicketViewModel.OptionsTab.IsBuyButtonEnabled = enableBuy
                    orderTicketViewModel.MultilegOptionsTab.IsBuyButtonEnabled = enableBuy

                    orderTicketViewModel.CashTab.IsSellButtonEnabled = enableSell
                    orderTicketViewModel.OptionsTab.IsSellButtonEnabled = enableSell
                    orderTicketViewModel.MultilegOptionsTab.IsSellButtonEnabled = enableSell

                    ' Option tickets can have selling turned off by the application, and outside
                    ' the multileg ticket a missing offer or invalid bid/ask disables all buttons.
                    If optionsTabManager.IsOption Then
                        If mApplication.DisableOpenSellOptions Then
                            enableSell = False
                            orderTicketViewModel.CashTab.IsSellButtonEnabled = enableSell
                            orderTicketViewModel.OptionsTab.IsSellButtonEnabled = enableSell
                            orderTicketViewModel.MultilegOptionsTab.IsSellButtonEnabled = enableSell
                        End If
                        If Not ProTrader.Main.Main.ptApplication.UseMultiLegTicket And (optionsTabManager.thereIsNoOfferThisExpiry OrElse optionsTabManager.InvalidBidAsk) Then
                            EnableOrderButtons(False)
                        End If
                    End If

                    If orderTicketViewModel.ProductSelectedIndex < 0 Then
                        EnableOrderButtons(False)
                    End If
                End If

                ' Lets WPF re-evaluate command availability after the button properties changed.
                InvokeActionOnUIThread(New System.Action(AddressOf System.Windows.Input.CommandManager.InvalidateRequerySuggested), True)

            Catch ex As Exception
                ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Switches the account subscription only when the account number differs: the old Update
    ''' handler is removed and the new account looked up and subscribed. An empty number leaves
    ''' mAccount as Nothing.
    ''' </summary>
    Private Sub LoadAccount(ByVal strPersonNumber As String)
        If mAccount Is Nothing OrElse Not mAccount.AccountNumber.Equals(strPersonNumber) Then
            If Not mAccount Is Nothing Then
                RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
            End If

            mAccount = Nothing

            If strPersonNumber.Length > 0 Then
                mAccount = ProTrader.Main.Main.ptApplication.bridgeTrader.Accounts.GetAccount(strPersonNumber)
                AddHandler mAccount.Update, AddressOf Account_OnUpdate
            End If
        End If
    End Sub
#End Region
#Region "Order Ticket View"
    ''' <summary>
    ''' Builds the WPF view, its view model and the four managers sharing it, then runs setup in
    ''' this order: titles, tab choice, accounts, product index, manager initialization, a forced
    ''' product-change pass, lot sizes, requested prices, strike flag, commission reset, order type
    ''' for changes, tab visibility, button state.
    ''' </summary>
    Private Sub InitializeTicketView()
        orderTicketView = New PTPresentation.Views.PTTicketView()
        orderTicketViewModel = New PTPresentation.ViewModels.TicketViewModel(CDec(Me.mStrike))
        Me.orderTicketView.DataContext = Me.orderTicketViewModel

        ticketAccountsManager = New PTTicketAccountsManager(Me.orderTicketViewModel, Me)
        cashTabManager = New PTTicketCashTabManager(Me.orderTicketViewModel, Me)
        optionsTabManager = New PTTicketOptionsTabManager(Me.orderTicketViewModel, Me)
        multilegOptionsTabManager = New PTTicketMultilegOptionsTabManager(Me.orderTicketViewModel, Me)

        AddHandler orderTicketViewModel.ProductSelectionChanged, AddressOf OnProductSelectionChanged
        AddHandler orderTicketViewModel.StrategyChanged, AddressOf OnStrategyChanged

        SetTitleStrings()
        SetWindowTitle()
        ' Only a close counts as a non-opening ticket for the view.
        orderTicketViewModel.IsTicketOpenOperation = Not mOperation = PTOrderOperationType.pt_close
        ' The multileg ticket always starts on its own tab. With no product given, the first
        ' product is selected.
        If ProTrader.Main.Main.ptApplication.UseMultiLegTicket Then
            If orderTicketViewModel.SelectedTab <> PTPresentation.ViewModels.TicketViewModel.Tabs.MultilegOptionsTab Then
                orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.MultilegOptionsTab
            End If

            If mProduct Is Nothing OrElse mProduct.Length < 1 Then
                If orderTicketViewModel.ProductSelectedIndex <> 0 Then
                    orderTicketViewModel.ProductSelectedIndex = 0
                End If
            End If
        End If

        ticketAccountsManager.Initialize()

        ' Selects the index of mProduct in the product list, writing it only when it differs from
        ' the current selection.
        If mProduct.Length > 0 Then
            For productIndex As Integer = 0 To Products.ProductList.Count - 1
                If Products.ProductList.Item(productIndex).value.Equals(mProduct) Then
                    If orderTicketViewModel.ProductSelectedIndex = productIndex Then
                        Exit For
                    Else
                        orderTicketViewModel.ProductSelectedIndex = productIndex
                    End If
                    Exit For
                End If
            Next
        End If

        cashTabManager.Initialize()

        optionsTabManager.Initialize()
        multilegOptionsTabManager.Initialize()

        ' Runs the product-change logic explicitly with this form as sender, so the option
        ' managers get their initial update even if the selected index did not change.
        OnProductSelectionChanged(Me, New EventArgs())

        ' Close uses the whole position quantity as the limit for lot sizes. Change of a non-open
        ' order looks up the underlying position and uses its quantity; change of an open order
        ' updates no limit. In both cases the lot size starts at the position's quantity, which
        ' requires mOpenPosition for non-group forms.
        If mOperation = PTOrderOperationType.pt_close Or mOperation = PTOrderOperationType.pt_change Then
            If Not mIsGroupOrderForm Then
                Dim lotSize As Long = mOpenPosition.Quantity
                Dim selectedLotSize As Long
                If mOperation = PTOrderOperationType.pt_close Then
                    selectedLotSize = lotSize
                ElseIf Not mOpenPosition.isOpen Then
                    Dim selectedPosition = mAccount.OpenPositionByPositionNumber(mOpenPosition.PositionNumber)
                    If Not selectedPosition Is Nothing Then
                        selectedLotSize = selectedPosition.Quantity
                    End If
                End If

                If selectedLotSize > 0 Then
                    cashTabManager.UpdateLotSizeDataForCloseOrder(selectedLotSize)
                    optionsTabManager.UpdateLotSizeDataForCloseOrder(selectedLotSize)
                    multilegOptionsTabManager.UpdateLotSizeDataForCloseOrder(selectedLotSize)
                End If

                orderTicketViewModel.CashTab.LotSize = lotSize
                orderTicketViewModel.OptionsTab.LotSize = lotSize
                orderTicketViewModel.MultilegOptionsTab.LotSize = lotSize
            End If
        ElseIf mCustomOrderSize > 0 Then
            orderTicketViewModel.CashTab.LotSize = CLng(mCustomOrderSize)
            orderTicketViewModel.OptionsTab.LotSize = CLng(mCustomOrderSize)
            orderTicketViewModel.MultilegOptionsTab.LotSize = CLng(mCustomOrderSize)
        Else
            orderTicketViewModel.CashTab.LotSize = CLng(mUserAcc.tradingDefaults.orderSize)
            orderTicketViewModel.OptionsTab.LotSize = CLng(mUserAcc.tradingDefaults.orderSize)
            orderTicketViewModel.MultilegOptionsTab.LotSize = CLng(mUserAcc.tradingDefaults.orderSize)
        End If
        cashTabManager.UpdateTotalQty()
        optionsTabManager.UpdateTotalQty()
        multilegOptionsTabManager.UpdateTotalQty()

        ' A change pre-fills the requested price from the pending order, with step increments
        ' based on the symbol's decimal places. Other operations start at 0, and forms loaded by a
        ' workspace also get a minimum of 0.
        If mOperation = PTOrderOperationType.pt_change Then
            Dim symbolPricePlaces As Integer = ApplicationModel.GetSymbolDecimalPlaces(mProduct)

            If cashTabManager IsNot Nothing Then cashTabManager.SetLimitIncrement(symbolPricePlaces, PTTicketTabManager.UpDownControlType.Limit)
            If optionsTabManager IsNot Nothing Then optionsTabManager.SetLimitIncrement(symbolPricePlaces, PTTicketTabManager.UpDownControlType.Limit)
            If multilegOptionsTabManager IsNot Nothing Then multilegOptionsTabManager.SetLimitIncrement(symbolPricePlaces, PTTicketTabManager.UpDownControlType.Limit)


            orderTicketViewModel.CashTab.RequestedPrice = CDec(mOpenPosition.RequestedPrice.Value)
            orderTicketViewModel.OptionsTab.RequestedPrice = CDec(mOpenPosition.RequestedPrice.Value)
            orderTicketViewModel.MultilegOptionsTab.RequestedPrice = CDec(mOpenPosition.RequestedPrice.Value)
        Else
            If mCreatedByWorkspaceLoad Then
                orderTicketViewModel.CashTab.RequestedPriceMinimum = 0D
                orderTicketViewModel.OptionsTab.RequestedPriceMinimum = 0D
                orderTicketViewModel.MultilegOptionsTab.RequestedPriceMinimum = 0D
            End If

            orderTicketViewModel.CashTab.RequestedPrice = 0D
            orderTicketViewModel.OptionsTab.RequestedPrice = 0D
            orderTicketViewModel.MultilegOptionsTab.RequestedPrice = 0D
        End If


        ' Strikes are recomputed on the first price unless the position is spot.
        If mOpenPosition Is Nothing Then
            mUpdateStrikeParam = True
        ElseIf mOpenPosition.isSpot Then
            mUpdateStrikeParam = False
        Else
            mUpdateStrikeParam = True
        End If

        ' Clears the product recorded by the product-change pass above, so the next product switch
        ' does not reset throttling for the product chosen during setup.
        mPreviousProduct = String.Empty

        orderTicketViewModel.AccountsSelector.Commission = 0
        orderTicketViewModel.AccountsSelector.IsCommissionOverrideCheckBoxChecked = False


        If mOperation = PTOrderOperationType.pt_change Then
            SetTypeFromOpenPosition()
        End If

        ' Option products open on the options tab, or on the multileg tab when the multileg ticket
        ' is used; everything else shows only the cash tab. InitializeFormVisibility may adjust
        ' this further.
        If optionsTabManager.IsOption And Not ProTrader.Main.Main.ptApplication.UseMultiLegTicket Then
            orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.OptionsTab
            orderTicketViewModel.IsOptionsTabVisible = True
            orderTicketViewModel.IsMultilegOptionsTabVisible = False
            orderTicketViewModel.IsCashTabVisible = False
        ElseIf multilegOptionsTabManager.IsOption Then
            orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.MultilegOptionsTab
            orderTicketViewModel.IsOptionsTabVisible = False
            orderTicketViewModel.IsMultilegOptionsTabVisible = True
            orderTicketViewModel.IsCashTabVisible = False
        Else
            orderTicketViewModel.IsCashTabVisible = True
            orderTicketViewModel.IsMultilegOptionsTabVisible = False
            orderTicketViewModel.IsOptionsTabVisible = False
        End If

        InitializeFormVisibility()
    End Sub

    ''' <summary>
    ''' mCreateTitle_ is the prefix that DefaultTitle joins with the product's display name.
    ''' </summary>
    Private Sub SetTitleStrings()
        mChangeTitle = mStrings.GetValue("title.change.order")
        mCloseTitle = mStrings.GetValue("title.close.order")
        mCreateTitle_ = mStrings.GetValue("title.create.order._")
        mCreateTitle = mStrings.GetValue("title.create.order")
    End Sub

    ''' <summary>
    ''' Looks up the instrument whose name matches product through FindName, and returns its name
    ''' split on '/'. For example, a name "AAA/BBB" gives {"AAA", "BBB"}. Nothing is returned when
    ''' no instrument matches.
    ''' </summary>
    Public Function GetCurrencyPair(ByVal product As String) As String()
        Me.symbolToFind = product
        Dim baseCurrency As String
        Dim quoteCurrency As String
        Dim foundInstrument As Instrument

        baseCurrency = String.Empty
        quoteCurrency = String.Empty

        Dim result As String()

        ' Find runs on a copy of the list and reads the search key from symbolToFind, which was
        ' set just above.
        foundInstrument = instrumentList.ToList().Find(AddressOf FindName)

        If foundInstrument IsNot Nothing Then
            Dim currencyPair As String() = foundInstrument.Name.Split("/"c)

            If currencyPair IsNot Nothing AndAlso currencyPair.Count() > 1 Then
                baseCurrency = currencyPair(0)
                quoteCurrency = currencyPair(1)
            End If

            result = currencyPair
        Else
            result = Nothing
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reads an integer setting for the ticket's account, or for the logged-in user when no account
    ''' is loaded. The account number must convert to Integer.
    ''' </summary>
    Private Function GetIntConfigurationValue(ByVal category As String, ByVal configTag As String, ByVal defaultValue As Integer) As Integer
        Dim _personNumber As Integer

        If mAccount Is Nothing Then
            _personNumber = CInt(ProTrader.Main.Main.ptApplication.bridgeTrader.UserID)
        Else
            _personNumber = CInt(mAccount.AccountNumber)
        End If

        Return GetIntConfigurationValue(_personNumber, category, configTag, defaultValue)
    End Function

    Public Function GetIntConfigurationValue(ByVal personNumber As Integer, ByVal category As String, ByVal tag As String, ByVal defaultValue As Integer) As Integer
        ' Keyed by person, by the long name of the current product, by category and by tag;
        ' defaultValue comes back when nothing is configured.
        Return (CType(Main.Main.ptApplication.BTRemotingClient, BTRemotingClient)).Configuration().GetConfigurationInt(personNumber, ApplicationModel.SymbolLongName(Me.mProduct), category, tag, defaultValue)
    End Function

    ''' <summary>
    ''' Shortcut that respects the initialization guard.
    ''' </summary>
    Public Sub SetCommission()
        Dim bypassCheck As Boolean = False

        SetCommission(bypassCheck)
    End Sub
    ''' <summary>
    ''' Pushes default commissions into the tab managers. Close tickets use close rates; a knock-out
    ''' strategy position uses the knock-out rate for both option sides. Other tickets use open
    ''' rates. bypassCheck allows this to run before initialization completes.
    ''' </summary>
    Public Sub SetCommission(ByRef bypassCheck As Boolean)
        If (Not mIsFormInitialized) And (Not bypassCheck) Then Exit Sub

        Dim cashOpenBuy As Double
        Dim cashOpenSell As Double
        Dim optionsOpenBuy As Double
        Dim optionsOpenSell As Double


        ' Per-account defaults when an account is loaded, otherwise the user's own defaults.
        Dim defaultCommissions As New PTUser.PTDefaultCommissions()
        If mAccount Is Nothing Then
            defaultCommissions = PTUser.currentUser.defaultCommission
        Else
            defaultCommissions.SetFrom(mAccount)
        End If

        If mOperation = PTOrderOperationType.pt_close Then
            cashOpenBuy = defaultCommissions.cashCloseBuy
            cashOpenSell = defaultCommissions.cashCloseSell
        Else
            cashOpenBuy = defaultCommissions.cashOpenBuy
            cashOpenSell = defaultCommissions.cashOpenSell
        End If

        If mOperation = PTOrderOperationType.pt_close Then
            ' Assumes the position object is a CBTPosition in order to read its strategy.
            If (Not mOpenPosition Is Nothing) AndAlso CType(mOpenPosition, CBTPosition).Strategy = OptionStrategies.OPTST_KNOCK_OUT Then
                optionsOpenBuy = defaultCommissions.optionKnockout
                optionsOpenSell = defaultCommissions.optionKnockout
            Else
                optionsOpenBuy = defaultCommissions.optionCloseBuy
                optionsOpenSell = defaultCommissions.optionCloseSell
            End If
        Else
            optionsOpenBuy = defaultCommissions.optionOpenBuy
            optionsOpenSell = defaultCommissions.optionOpenSell
        End If

        cashTabManager.UpdateCommission(cashOpenBuy, cashOpenSell)
        optionsTabManager.UpdateCommission(optionsOpenBuy, optionsOpenSell)
        multilegOptionsTabManager.UpdateCommission(optionsOpenBuy, optionsOpenSell)
    End Sub

    ''' <summary>
    ''' Applies tab visibility, product-combo enablement and close/cancel mode after setup.
    ''' isGroupTradeEnabled is a local False, so the multileg branch depends only on
    ''' UseMultiLegTicket.
    ''' </summary>
    Private Sub InitializeFormVisibility()
        Dim isGroupTradeEnabled As Boolean = False
        Dim optionsTabSelected As Boolean = False

        BuySellButtonEnabled()
        ' Close and change tickets keep the product fixed to the position's product.
        orderTicketViewModel.IsProductComboBoxEnabled = Me.OperationType <> Models.PTOrderOperationType.pt_close And Me.OperationType <> Models.PTOrderOperationType.pt_change

        If ProTrader.Main.Main.ptApplication.UseMultiLegTicket Or isGroupTradeEnabled Then
            orderTicketViewModel.IsMultilegOptionsTabVisible = True
            If orderTicketViewModel.IsMultilegOptionsTabVisible Then
                orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.MultilegOptionsTab
                optionsTabSelected = True
            End If
            orderTicketViewModel.IsOptionsTabVisible = False
            orderTicketViewModel.IsCashTabVisible = False
        End If

        ' Without the multileg ticket, the cash tab shows for non-options and the options tab for
        ' options; a price quote shows both. When the cash tab shows, it is selected and cash mode
        ' is set.
        If Not ProTrader.Main.Main.ptApplication.UseMultiLegTicket Then
            orderTicketViewModel.IsMultilegOptionsTabVisible = (ProTrader.Main.Main.ptApplication.UseMultiLegTicket Or isGroupTradeEnabled)
            orderTicketViewModel.IsCashTabVisible = Not optionsTabManager.IsOption OrElse mOperation = PTOrderOperationType.pt_price_quote
            If orderTicketViewModel.IsCashTabVisible Then
                If Not optionsTabSelected Then
                    orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab
                End If
                If Not cashTabManager Is Nothing Then cashTabManager.SetCashMode()
            End If
            orderTicketViewModel.IsOptionsTabVisible = optionsTabManager.IsOption OrElse mOperation = PTOrderOperationType.pt_price_quote
        End If

        ' Tells both option managers whether a close/change is working on an option, judged by
        ' options-tab visibility.
        If mOperation = PTOrderOperationType.pt_change OrElse mOperation = PTOrderOperationType.pt_close Then
            optionsTabManager.IsCloseCancelOnOption = orderTicketViewModel.IsOptionsTabVisible
            multilegOptionsTabManager.IsCloseCancelOnOption = orderTicketViewModel.IsOptionsTabVisible
        End If
    End Sub

    ''' <summary>
    ''' Copies the pending order's order type and time-in-force into each tab by matching
    ''' valueObject. After an order-type match, the manager's selection handler runs so dependent
    ''' controls update. Entries with no match keep their current selection.
    ''' </summary>
    Private Sub SetTypeFromOpenPosition()
        Dim tempOrderType As BridgeTraderOrderType = mOpenPosition.OrderType()
        Dim tempTimeInForce As BridgeTraderTimeInForce = mOpenPosition.TimeInForce

        'Setting OrderType
        For index As Integer = 0 To orderTicketViewModel.CashTab.OrderTypesCollection.Count - 1
            If orderTicketViewModel.CashTab.OrderTypesCollection.Item(index).valueObject = tempOrderType Then
                orderTicketViewModel.CashTab.OrderTypeSelectedIndex = index
                cashTabManager.OnOrderTypeSelectionChanged(Me, New EventArgs())
                Exit For
            End If
        Next index

        For index As Integer = 0 To orderTicketViewModel.OptionsTab.OrderTypesCollection.Count - 1
            If orderTicketViewModel.OptionsTab.OrderTypesCollection.Item(index).valueObject = tempOrderType Then
                orderTicketViewModel.OptionsTab.OrderTypeSelectedIndex = index
                optionsTabManager.OnOrderTypeSelectionChanged(Me, New EventArgs())
                Exit For
            End If
        Next index

        For index As Integer = 0 To orderTicketViewModel.MultilegOptionsTab.OrderTypesCollection.Count - 1
            If orderTicketViewModel.MultilegOptionsTab.OrderTypesCollection.Item(index).valueObject = tempOrderType Then
                orderTicketViewModel.MultilegOptionsTab.OrderTypeSelectedIndex = index
                multilegOptionsTabManager.OnOrderTypeSelectionChanged(Me, New EventArgs())
                Exit For
            End If
        Next index

        'Setting TimeInForce
        For index As Integer = 0 To orderTicketViewModel.CashTab.OrderTypeExtCollection.Count - 1
            If orderTicketViewModel.CashTab.OrderTypeExtCollection.Item(index).valueObject = tempTimeInForce Then
                orderTicketViewModel.CashTab.OrderTypeExtSelectedIndex = index
                Exit For
            End If
        Next index
        For index As Integer = 0 To orderTicketViewModel.OptionsTab.OrderTypeExtCollection.Count - 1
            If orderTicketViewModel.OptionsTab.OrderTypeExtCollection.Item(index).valueObject = tempTimeInForce Then
                orderTicketViewModel.OptionsTab.OrderTypeExtSelectedIndex = index
                Exit For
            End If
        Next index
        For index As Integer = 0 To orderTicketViewModel.MultilegOptionsTab.OrderTypeExtCollection.Count - 1
            If orderTicketViewModel.MultilegOptionsTab.OrderTypeExtCollection.Item(index).valueObject = tempTimeInForce Then
                orderTicketViewModel.MultilegOptionsTab.OrderTypeExtSelectedIndex = index
                Exit For
            End If
        Next index
    End Sub

    ''' <summary>
    ''' Validates the active tab and records state for PlaceAnOrder, so it must run first. Checks
    ''' run in this order: account, commission override, quantity, close quantity, strike range and
    ''' step, fill price, order type and time-in-force, stop/limit prices, contingent orders. It
    ''' returns False at the first failure and shows a message unless byPassErrors is set.
    ''' </summary>
    Public Function ValidOrder(ByVal isAbuy As Boolean, ByVal byPassErrors As Boolean) As Boolean
        If mIsFormInitialized = False Then
            Return False
        End If

        Dim strAlternateMessage As String = String.Empty
        Dim onBestSide As Boolean = False
        Dim contingentFill As Double
        Dim selectedItem As PTPresentation.ViewModels.OrderTicketTabViewModel

        ' Any tab other than cash or options is treated as the multileg tab.
        If orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab Then
            selectedItem = orderTicketViewModel.CashTab
        ElseIf orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.OptionsTab Then
            selectedItem = orderTicketViewModel.OptionsTab
        Else
            selectedItem = orderTicketViewModel.MultilegOptionsTab
        End If

        ' With the account panel visible and enabled, the selected person must parse as a 64-bit
        ' number.
        If orderTicketViewModel.AccountsSelector.IsDisplayAccountPanelVisible And Me.ticketAccountsManager.Enabled Then
            Dim person As Int64
            If String.IsNullOrEmpty(Me.ticketAccountsManager.SelectedPerson()) OrElse
               Not Int64.TryParse(Me.ticketAccountsManager.SelectedPerson, person) Then

                If Not byPassErrors Then mMsgBox.ErrorMsg("error.value.is.required")
                Return False
            End If
        End If

        ' -1 means no override. An override that is NaN, negative or above the application maximum
        ' is rejected, and an invalid value leaves mCommission at -1.
        mCommission = -1
        If orderTicketViewModel.AccountsSelector.IsCommissionOverrideCheckBoxVisible And orderTicketViewModel.AccountsSelector.IsCommissionOverrideCheckBoxChecked Then
            mCommission = orderTicketViewModel.AccountsSelector.Commission
            If [Double].IsNaN(mCommission) OrElse mCommission < 0 Then
                mCommission = -1
                If Not byPassErrors Then mMsgBox.ErrorMsg("error.invalid.value")
                Return False
            End If
            If mCommission > mApplication.maxCommission Then
                If Not byPassErrors Then mMsgBox.ErrorMsg("error.value.greater.than.max.allowed", " (" & Format.FormatNonPriceValue(mApplication.maxCommission) & ")")
                Return False
            End If
        End If

        mProduct = Product
        Dim orderQty As Long = selectedItem.LotSize()

        If Not mIsGroupOrderForm Then
            ' Zero is rejected, and so is anything above a positive QuantityLimit. For example,
            ' with a limit of 100, 150 fails; a limit of 0 means no upper limit.
            If orderQty = 0 Or (mApplication.QuantityLimit > 0 And orderQty > mApplication.QuantityLimit) Then
                If Not byPassErrors Then mMsgBox.ErrorMsg("error.invalid.quantity")
                Return False
            End If
        Else
            If Not ValidateGroupOrderQty() Then
                If Not byPassErrors Then mMsgBox.ErrorMsg("error.invalid.quantity")
                Return False
            End If
        End If

        ' A close may not exceed the open position's quantity.
        If mOperation = PTOrderOperationType.pt_close AndAlso orderQty > mOpenPosition.Quantity Then
            If Not byPassErrors Then mMsgBox.ErrorMsg("error.invalid.quantity")
            Return False
        End If

        If orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab Then
            mFill = cashTabManager.GetDisplayedFillPrice(isAbuy)
        ElseIf orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.OptionsTab Then
            mFill = optionsTabManager.GetDisplayedFillPrice(isAbuy, onBestSide)
        Else
            mFill = multilegOptionsTabManager.GetDisplayedFillPrice(isAbuy, onBestSide)
        End If

        ' When the options total quantity reaches this configured threshold (if above 0), the
        ' strike range and strike step checks below are skipped.
        Dim VAL_ANY_STRIKE_PRICE As Integer = GetIntConfigurationValue("PRODUCT_SETTINGS", "ANY_STRIKE_PRICE_VALID", 0)  ' This value is set via "PRODUCT_SETTINGS" configuration
        Dim blnAnyStrikeIsValid As Boolean = False

        If IsNumeric(orderTicketViewModel.OptionsTab.TotalQuantity) AndAlso VAL_ANY_STRIKE_PRICE > 0 AndAlso CDbl(orderTicketViewModel.OptionsTab.TotalQuantity) >= VAL_ANY_STRIKE_PRICE Then
            blnAnyStrikeIsValid = True
        End If

        If Not blnAnyStrikeIsValid And optionsTabManager.IsOption And Not mOperation = PTOrderOperationType.pt_close Then
            Dim configPrice As ICompanyPrices = mApplication.GetCurrentPrice(mProduct)
            Dim dStrikeIncrement As Double = mApplication.GetCurrentPricesSettings(configPrice, orderTicketViewModel.OptionsTab.ExpiryText).SettingsData(SettingValueTypes.StrikeIncrement)
            Dim dMinStrike As Double

            ' The mid price is rounded to the nearest strike step. Puts allow 39 steps below it
            ' and calls 19, and the window spans 59 steps. Example: mid 1.1234, step 0.005, centre
            ' 225 x 0.005 = 1.125. A call minimum is 1.125 - 0.100 + 0.005 = 1.030, and the
            ' maximum is 1.030 + 0.295 = 1.325.
            dMinStrike = CInt(Math.Round(configPrice.Prices.PriceData(PriceValueTypes.Mid) / dStrikeIncrement, 0)) * dStrikeIncrement
            If orderTicketViewModel.OptionsTab.PTOptionSide = BridgeTraderOptionType.OT_PUT Then
                dMinStrike = dMinStrike - (dStrikeIncrement * 40) + dStrikeIncrement
            Else
                dMinStrike = dMinStrike - (dStrikeIncrement * 20) + dStrikeIncrement
            End If
            Dim dMaxStrike As Double = dMinStrike + dStrikeIncrement * 59
            'if decimal strike doesnt round to min or max,eg strike 0.1495 strikeIncrement is 0.0001
            If CDbl(Math.Round((orderTicketViewModel.OptionsTab.OptionsStrike), 4)) < Math.Round(dMinStrike, 4) Or CDbl(Math.Round((orderTicketViewModel.OptionsTab.OptionsStrike), 4)) > Math.Round(dMaxStrike, 4) Then
                If (CDbl(Math.Round((orderTicketViewModel.OptionsTab.OptionsStrike), 4)) < Math.Round(dMinStrike, 4)) Then
                    strAlternateMessage = mStrings.GetValue("lbl.minimum") & " " & Format.FormatPrice(dMinStrike, mProduct, False)
                Else
                    strAlternateMessage = mStrings.GetValue("lbl.maximum") & " " & Format.FormatPrice(dMaxStrike, mProduct, False)
                End If
                If Not byPassErrors Then mMsgBox.ErrorMsg("error.invalid.strike", strAlternateMessage)
                Return False
            End If
        End If

        ' A zero fill on the best side is rejected for non-close orders.
        If mFill = 0 And onBestSide And Not mOperation = PTOrderOperationType.pt_close Then
            If Not byPassErrors Then mMsgBox.ErrorMsg("error.invalid.strike", strAlternateMessage)
            ' The options-tab strike must be a whole multiple of its step; for example 1.125 with
            ' step 0.005 passes, 1.127 fails. This reads the options tab's values whatever tab is
            ' selected, unless the any-strike threshold applies or the order is a close.
            Return False
        ElseIf Not blnAnyStrikeIsValid AndAlso orderTicketViewModel.OptionsTab.OptionsStrike Mod orderTicketViewModel.OptionsTab.OptionsStrikeIncrement <> 0 And Not mOperation = PTOrderOperationType.pt_close Then  ' if Strike % Increment
            If Not byPassErrors Then mMsgBox.ErrorMsg("error.invalid.strike.size", strAlternateMessage)
            Return False
        ElseIf mFill = 0 And orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab Then
            If Not byPassErrors Then mMsgBox.ErrorMsg("error.technical.difficulties")
            Return False
        End If

        ' Market orders always use GFD. Other types need a selected time-in-force, or validation
        ' fails.
        mOrderType = selectedItem.SelectedOrderType.valueObject
        If mOrderType = BridgeTraderOrderType.MARKET Then
            mTimeInForce = BridgeTraderTimeInForce.GFD
        ElseIf Not selectedItem.SelectedOrderTypeExt Is Nothing Then
            mTimeInForce = CType(selectedItem.SelectedOrderTypeExt.valueObject, BridgeTraderTimeInForce)
        Else
            If Not byPassErrors Then mMsgBox.ErrorMsg("error.invalid.value", strAlternateMessage)
            Return False
        End If

        ' Stop and limit prices are checked against the fill. Contingent orders are then checked
        ' against the requested price; for other order types they are checked against the fill.
        If (mOrderType = BridgeTraderOrderType.STOP) Or (mOrderType = BridgeTraderOrderType.LIMIT) Then
            If orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab Then
                If Not ValidStopLimit(mOrderType, isAbuy, mFill, PTTicketTabManager.UpDownControlIds.CashLimit, Me.mOperation, byPassErrors) Then
                    Return False
                End If
            Else
                If Not ValidStopLimit(mOrderType, isAbuy, mFill, PTTicketTabManager.UpDownControlIds.OptionsLimit, Me.mOperation, byPassErrors) Then
                    Return False
                End If
            End If
            contingentFill = CDbl(selectedItem.RequestedPrice)
        Else
            contingentFill = mFill
        End If


        ' Contingent stop and limit orders protect the new position, so they are validated as
        ' closing orders on the opposite side.
        If selectedItem.IsContingentStopChecked Then
            If orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab Then
                If Not ValidStopLimit(BridgeTraderOrderType.STOP, Not isAbuy, contingentFill, PTTicketTabManager.UpDownControlIds.CashContStop, PTOrderOperationType.pt_close, byPassErrors) Then
                    Return False
                End If
            Else
                If Not ValidStopLimit(BridgeTraderOrderType.STOP, Not isAbuy, contingentFill, PTTicketTabManager.UpDownControlIds.OptionsContStop, PTOrderOperationType.pt_close, byPassErrors) Then
                    Return False
                End If
            End If
        End If

        If selectedItem.IsContingentLimitChecked Then
            If orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab Then
                If Not ValidStopLimit(BridgeTraderOrderType.LIMIT, Not isAbuy, contingentFill, PTTicketTabManager.UpDownControlIds.CashContLimit, PTOrderOperationType.pt_close, byPassErrors) Then
                    Return False
                End If
            Else
                If Not ValidStopLimit(BridgeTraderOrderType.LIMIT, Not isAbuy, contingentFill, PTTicketTabManager.UpDownControlIds.OptionsContLimit, PTOrderOperationType.pt_close, byPassErrors) Then
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Default group quantity check; overriding forms supply the real rule.
    ''' </summary>
    Protected Overridable Function ValidateGroupOrderQty() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Checks a stop/limit price entered in the given control. Opening orders: a buy stop must be
    ''' at or above the fill and a buy limit at or below; sells are mirrored. Closes and changes of
    ''' non-open orders must keep the minimum stop distance d from the fill, and the quantity must
    ''' fit what remains available for stops or limits. A value of 0 is always invalid.
    ''' </summary>
    Public Function ValidStopLimit(ByVal orderType As BridgeTraderOrderType, ByVal isAbuy As Boolean, ByVal dblFill As Double, ByVal numericUpDownControlId As PTTicketTabManager.UpDownControlIds, ByVal operationType As PTOrderOperationType, ByVal byPassErrors As Boolean, Optional displayMessage As Boolean = True) As Boolean
        If mIsFormInitialized = False Then
            Return False
        End If

        Dim strAlternateMessage As String = String.Empty
        Dim closeOrderTest As Boolean = Not isAbuy
        Dim currencyConfigurationPrice As MibeVanPricesInterfaces.ICompanyPrices
        Dim dblStopLossDistance As Double
        Dim dblLimitDistance As Double
        Dim permittedValue As Boolean = True
        Dim selectedTab As PTPresentation.ViewModels.OrderTicketTabViewModel
        Dim validatedValue As Decimal

        Select Case numericUpDownControlId
            Case PTTicketTabManager.UpDownControlIds.CashContLimit
                validatedValue = Me.orderTicketViewModel.CashTab.RequestedContingentLimit
            Case PTTicketTabManager.UpDownControlIds.CashContStop
                validatedValue = Me.orderTicketViewModel.CashTab.RequestedContingentStop
            Case PTTicketTabManager.UpDownControlIds.CashLimit
                validatedValue = Me.orderTicketViewModel.CashTab.RequestedPrice
            Case PTTicketTabManager.UpDownControlIds.OptionsContLimit
                validatedValue = Me.orderTicketViewModel.OptionsTab.RequestedContingentLimit
            Case PTTicketTabManager.UpDownControlIds.OptionsContStop
                validatedValue = Me.orderTicketViewModel.OptionsTab.RequestedContingentStop
            Case PTTicketTabManager.UpDownControlIds.OptionsLimit
                validatedValue = Me.orderTicketViewModel.OptionsTab.RequestedPrice
            Case PTTicketTabManager.UpDownControlIds.OptionsStrike
                validatedValue = Me.orderTicketViewModel.OptionsTab.OptionsStrike
        End Select

        If orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab Then
            selectedTab = orderTicketViewModel.CashTab
        Else
            selectedTab = orderTicketViewModel.OptionsTab
        End If

        Try
            If validatedValue = 0 Then
                strAlternateMessage = mStrings.GetValue("error.invalid.stop.limit.price")
                Return False
            End If

            currencyConfigurationPrice = mApplication.GetCurrentPrice(mProduct)

            ' Example opening buy limit with fill 1.2000: 1.2050 is above the fill and fails with
            ' a maximum of 1.2000, while 1.1990 passes.
            If (operationType <> PTOrderOperationType.pt_close And operationType <> PTOrderOperationType.pt_change) _
                Or (operationType = PTOrderOperationType.pt_change AndAlso mOpenPosition.isOpen) Then  'Not a stop or limit order...order at fill is ok

                If orderType = BridgeTraderOrderType.STOP And closeOrderTest And CDbl(validatedValue) > dblFill Then
                    strAlternateMessage = mStrings.GetValue("lbl.maximum.price") & " " & Format.FormatPrice(dblFill, mProduct, False) & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                    Return False
                ElseIf orderType = BridgeTraderOrderType.LIMIT And closeOrderTest And CDbl(validatedValue) < dblFill Then
                    strAlternateMessage = mStrings.GetValue("lbl.minimum.price") & " " & Format.FormatPrice(dblFill, mProduct, False) & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                    Return False
                ElseIf orderType = BridgeTraderOrderType.STOP And isAbuy And CDbl(validatedValue) < dblFill Then
                    strAlternateMessage = mStrings.GetValue("lbl.minimum.price") & " " & Format.FormatPrice(dblFill, mProduct, False) & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                    Return False
                ElseIf orderType = BridgeTraderOrderType.LIMIT And isAbuy And CDbl(validatedValue) > dblFill Then
                    strAlternateMessage = mStrings.GetValue("lbl.maximum.price") & " " & Format.FormatPrice(dblFill, mProduct, False) & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                    Return False
                End If

                Return True
            Else    ' closing or  change 
                ' Example close with fill 1.2000 and minimum distance 0.0010: a sell stop must be
                ' at or below 1.1990 and a sell limit at or above 1.2010.
                dblStopLossDistance = dblFill - currencyConfigurationPrice.SettingsModels(0).GetSAMData(MibeVanPricesInterfaces.SAMDataValues.SAM_MinStopDistance)
                dblLimitDistance = dblFill + currencyConfigurationPrice.SettingsModels(0).GetSAMData(MibeVanPricesInterfaces.SAMDataValues.SAM_MinStopDistance)

                Dim openPosition As IBTOpenPosition
                Dim pendingOrderType As BridgeTraderOrderType
                Dim qtyAlreadyPending As Integer = 0
                Dim limitQtyAlreadyPending As Integer = 0

                ' When changing, the pending order's own quantity is added back to what is
                ' available, because replacing it frees that amount.
                If operationType = PTOrderOperationType.pt_change Then
                    pendingOrderType = mOpenPosition.OrderType
                    openPosition = mAccount.OpenPositionByPositionNumber(mOpenPosition.PositionNumber)

                    If pendingOrderType = BridgeTraderOrderType.STOP Then
                        qtyAlreadyPending = CInt(mOpenPosition.Quantity)
                    ElseIf pendingOrderType = BridgeTraderOrderType.LIMIT Then
                        limitQtyAlreadyPending = CInt(mOpenPosition.Quantity)
                    End If
                Else
                    openPosition = mOpenPosition
                End If

                Dim orderQty As Long = selectedTab.LotSize
                ' The available-quantity limits apply only when the position has a positive filled
                ' amount.
                If Not openPosition Is Nothing AndAlso orderType = BridgeTraderOrderType.STOP AndAlso orderQty > (openPosition.StopQuantityAvailable + qtyAlreadyPending) AndAlso openPosition.Filled > 0 Then
                    permittedValue = False
                    strAlternateMessage = mStrings.GetValue("error.invalid.stop.qty.close")
                    Return False
                ElseIf Not openPosition Is Nothing AndAlso orderType = BridgeTraderOrderType.LIMIT AndAlso orderQty > (openPosition.LimitQuantityAvailable + limitQtyAlreadyPending) AndAlso openPosition.Filled > 0 Then
                    permittedValue = False
                    strAlternateMessage = mStrings.GetValue("error.invalid.limit.qty.close")
                    Return False
                End If

                If orderType = BridgeTraderOrderType.STOP And closeOrderTest And dblStopLossDistance < CDbl(validatedValue) Then
                    strAlternateMessage = mStrings.GetValue("lbl.maximum.price") & " " & Format.FormatPrice(dblStopLossDistance, mProduct, False) & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                    Return False
                ElseIf orderType = BridgeTraderOrderType.LIMIT And closeOrderTest And dblLimitDistance > CDbl(validatedValue) Then
                    strAlternateMessage = mStrings.GetValue("lbl.minimum.price") & " " & Format.FormatPrice(dblLimitDistance, mProduct, False) & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                    Return False
                ElseIf orderType = BridgeTraderOrderType.STOP And isAbuy And dblLimitDistance > CDbl(validatedValue) Then
                    strAlternateMessage = mStrings.GetValue("lbl.minimum.price") & " " & Format.FormatPrice(dblLimitDistance, mProduct, False) & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                    Return False
                ElseIf orderType = BridgeTraderOrderType.LIMIT And isAbuy And dblStopLossDistance < CDbl(validatedValue) Then
                    strAlternateMessage = mStrings.GetValue("lbl.maximum.price") & " " & Format.FormatPrice(dblStopLossDistance, mProduct, False) & vbCrLf & vbCrLf & mStrings.GetValue("error.invalid.request.price.range")
                    Return False
                End If

                Return True
            End If

        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        Finally
            ' The message assembled by the failing check is shown after the cursor is reset,
            ' unless byPassErrors is set.
            If Not ValidStopLimit And displayMessage Then
                If Not permittedValue Then
                    Dim lotSizeControlEnabled As Boolean = selectedTab.IsLotSizeControlEnabled
                End If
                Me.Cursor = Cursors.Default
                If Not byPassErrors Then mMsgBox.ErrorMsg(String.Empty, strAlternateMessage)
            End If
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Suggests a stop/limit price at a gap from dblFill. The divisor is 10^(places - places Mod
    ''' 2); with 5 decimals that is 10^4, so a configured gap of 20 becomes 0.0020. Closes widen the
    ''' gap to the minimum stop distance when smaller. Example buy stop, fill 1.2000: 1.2020. On
    ''' error dblFill is returned.
    ''' </summary>
    Public Function GetStopLimitValue(ByVal dblFill As Double, ByVal symbol As String, ByVal orderType As BridgeTraderOrderType, ByVal operationType As PTOrderOperationType) As Double
        Dim value As Double = dblFill

        Try
            Dim currencyPrice As ICompanyPrices
            Dim symbolPricePlaces As Integer
            Dim symbolPriceDivisor As Double

            Dim defaultGapSize As Double
            Dim defaultGapSizeNeg As Double
            Dim minGapSize As Double

            Dim positionSell As Boolean
            Dim positionBuy As Boolean

            Dim stopInterval As Double
            Dim limitInterval As Double

            currencyPrice = mApplication.GetCurrentPrice(mProduct)

            symbolPricePlaces = ApplicationModel.GetSymbolDecimalPlaces(symbol)
            symbolPriceDivisor = 10 ^ (symbolPricePlaces - symbolPricePlaces Mod 2)

            defaultGapSize = mUserAcc.tradingDefaults.stopLimitGap / symbolPriceDivisor
            defaultGapSizeNeg = 1 / symbolPriceDivisor

            minGapSize = defaultGapSize
            If Me.mOperation = PTOrderOperationType.pt_close AndAlso minGapSize <= currencyPrice.SettingsModels.Item(0).GetSAMData(MibeVanPricesInterfaces.SAMDataValues.SAM_MinStopDistance) Then
                minGapSize = currencyPrice.SettingsModels.Item(0).GetSAMData(MibeVanPricesInterfaces.SAMDataValues.SAM_MinStopDistance)
            End If

            stopInterval = dblFill + minGapSize
            limitInterval = dblFill - minGapSize

            ' Closing a short, a stop or limit sits above the fill and the other below; closing a
            ' long mirrors this. Opening: a sell stop or buy limit goes below the fill, a sell
            ' limit or buy stop above.
            If operationType = PTOrderOperationType.pt_close Then
                If mOpenPosition Is Nothing Then
                    positionSell = Me.IsSell
                    positionBuy = Me.IsBuy
                Else
                    positionSell = mOpenPosition.isSell
                    positionBuy = mOpenPosition.isBuy
                End If

                If (positionSell And orderType = BridgeTraderOrderType.STOP) Or (positionBuy And orderType = BridgeTraderOrderType.LIMIT) Then
                    value = stopInterval
                End If

                If (positionBuy And orderType = BridgeTraderOrderType.STOP) Or (positionSell And orderType = BridgeTraderOrderType.LIMIT) Then
                    value = limitInterval
                End If
            Else
                If (Me.IsSell And orderType = BridgeTraderOrderType.STOP) Or (Me.IsBuy And orderType = BridgeTraderOrderType.LIMIT) Then
                    value = limitInterval
                End If

                If (Me.IsSell And orderType = BridgeTraderOrderType.LIMIT) Or (Me.IsBuy And orderType = BridgeTraderOrderType.STOP) Then
                    value = stopInterval
                End If
            End If

            ' Never below one unit of the smallest step (1 / divisor).
            If value < defaultGapSizeNeg Then   'Minimum stop for unit is and should be 1
                value = defaultGapSizeNeg
            End If

        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, New StackFrame(0).GetMethod().Name)
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Builds the order data and hands it to ProcessOrderTicket. With executeTheOrder False, the
    ''' result is an order set for margin previews. When executing, the result is Nothing and the
    ''' outcome arrives through the BTLPlaceOrderStatus event.
    ''' </summary>
    Public Function PlaceAnOrder(ByVal buyOrSell As BridgeTraderBuyIndicator, ByVal executeTheOrder As Boolean, ByVal orderMethod As PTOrder.orderMethods) As IOrders
        If mIsFormInitialized = False Then
            Return Nothing
        End If

        Dim orderData As PTOrder.OrderInputData
        orderData = GetOrderInputData(buyOrSell, executeTheOrder)

        If Not orderData Is Nothing Then
            Return ProcessOrderTicket(orderData, executeTheOrder, orderMethod)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Maps the selected tab to its tab view model; unknown values fall back to the multileg tab,
    ''' and a missing view model gives Nothing.
    ''' </summary>
    Private Function GetSelectedOrderTab() As PTPresentation.ViewModels.OrderTicketTabViewModel
        If Not orderTicketViewModel Is Nothing Then
            Select Case orderTicketViewModel.SelectedTab
                Case PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab
                    Return orderTicketViewModel.CashTab
                Case PTPresentation.ViewModels.TicketViewModel.Tabs.OptionsTab
                    Return orderTicketViewModel.OptionsTab
                Case PTPresentation.ViewModels.TicketViewModel.Tabs.MultilegOptionsTab
                    Return orderTicketViewModel.MultilegOptionsTab
                Case Else
                    Return orderTicketViewModel.MultilegOptionsTab
            End Select
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Collects everything an order needs from the active tab and the state left by ValidOrder:
    ''' contingent settings, option type, expiry, requested price, strike, person, product and
    ''' per-account inputs. Unchecked contingents default to GTC at price 0. When executing, it also
    ''' shows the processing status.
    ''' </summary>
    Friend Function GetOrderInputData(ByVal buyOrSell As BridgeTraderBuyIndicator, ByVal executeTheOrder As Boolean) As PTOrder.OrderInputData
        Dim selectedItem As PTPresentation.ViewModels.OrderTicketTabViewModel
        Dim quantity As Long
        Dim contingentStopTimeInForce As BridgeTraderTimeInForce = BridgeTraderTimeInForce.GTC
        Dim contingentStopRequestedPrice As Double = 0
        Dim contingentLimitTimeInForce As BridgeTraderTimeInForce = BridgeTraderTimeInForce.GTC
        Dim contingentLimitRequestedPrice As Double = 0

        selectedItem = GetSelectedOrderTab()
        quantity = selectedItem.LotSize

        If selectedItem.IsContingentStopChecked Then
            contingentStopTimeInForce = selectedItem.SelectedContingentStopExt.valueObject
            contingentStopRequestedPrice = CDbl(selectedItem.RequestedContingentStop)
        End If

        If selectedItem.IsContingentLimitChecked Then
            contingentLimitTimeInForce = selectedItem.SelectedContingentLimitExt.valueObject
            contingentLimitRequestedPrice = CDbl(selectedItem.RequestedContingentLimit)
        End If

        Dim orderGroupNo As Integer = mApplication.GroupNumber()

        If executeTheOrder Then
            Me.Cursor = Cursors.WaitCursor
            orderTicketViewModel.Status = mStrings.GetValue("status.processing.request")

            Me.Refresh()
        End If

        'Get Option Type
        Dim orderOptionType As BridgeTraderOptionType
        If orderTicketViewModel.OptionsTab.PTOptionSide = BridgeTraderOptionType.OT_PUT Then
            orderOptionType = BridgeTraderOptionType.OT_PUT
        Else
            orderOptionType = BridgeTraderOptionType.OT_CALL
        End If


        Dim configPrice As ICompanyPrices
        Dim expiryText As String
        Dim expirationDate As Date
        ' Option expiry comes from the tab's expiry text, or from Tenor when the text is empty. A
        ' date string is parsed directly; otherwise it is resolved from the price settings at
        ' server time, from the option quote, or (multileg) from the first leg. 1 Jan 1990 is used
        ' for non-options and legless multileg tickets.
        If optionsTabManager.IsOption Then
            configPrice = mApplication.GetCurrentPrice(mProduct)
            If Not configPrice Is Nothing Then
                If Not ProTrader.Main.Main.ptApplication.UseMultiLegTicket = True Then
                    If orderTicketViewModel.OptionsTab.ExpiryText.Length = 0 Then
                        expiryText = Tenor
                    Else
                        expiryText = orderTicketViewModel.OptionsTab.ExpiryText
                    End If
                    If IsDate(expiryText) Then
                        expirationDate = CDate(expiryText)
                    Else
                        If orderTicketViewModel.OptionsTab.OptionQuote Is Nothing Then
                            expirationDate = configPrice.Settings.PricesSettings(expiryText, mApplication.GetServerTime()).ExpirationDate
                        Else
                            expirationDate = orderTicketViewModel.OptionsTab.OptionQuote.ExpirationDate
                        End If
                    End If
                ElseIf ProTrader.Main.Main.ptApplication.UseMultiLegTicket = True Then
                    If orderTicketViewModel.MultilegOptionsTab.ExpiryText.Length = 0 Then
                        expiryText = Tenor
                    Else
                        expiryText = orderTicketViewModel.MultilegOptionsTab.ExpiryText
                    End If
                    If IsDate(expiryText) Then
                        expirationDate = CDate(expiryText)
                    Else
                        If Not orderTicketViewModel.MultilegOptionsTab.Legs Is Nothing AndAlso orderTicketViewModel.MultilegOptionsTab.Legs.Count > 0 Then
                            expirationDate = orderTicketViewModel.MultilegOptionsTab.Legs(0).OptionQuote.ExpirationDate
                        Else
                            expirationDate = New Date(1990, 1, 1)
                        End If
                    End If
                End If
            End If
        Else
            expirationDate = DateSerial(1990, 1, 1)
        End If

        Dim requestedPrice As Double
        ' Executed market orders use the validated fill. Previews and market closes use the last
        ' ask for buys and the last bid for sells. Every other order uses the tab's requested
        ' price.
        If (Me.mOrderType = BridgeTraderOrderType.MARKET And Not Me.mOperation = PTOrderOperationType.pt_close) Then
            requestedPrice = Me.mFill
            If Not executeTheOrder Then
                If buyOrSell = BridgeTraderBuyIndicator.BUY Then
                    requestedPrice = Me.mLastAsk
                Else
                    requestedPrice = Me.mLastBid
                End If
            End If
        ElseIf Me.mOperation = PTOrderOperationType.pt_close And Me.mOrderType = BridgeTraderOrderType.MARKET Then
            If buyOrSell = BridgeTraderBuyIndicator.BUY Then
                requestedPrice = Me.mLastAsk
            Else
                requestedPrice = Me.mLastBid
            End If
        Else
            requestedPrice = CDbl(selectedItem.RequestedPrice)
        End If

        Dim orderStrike As Double
        If optionsTabManager.IsOption Then
            orderStrike = CDbl(orderTicketViewModel.OptionsTab.OptionsStrike)
        Else
            orderStrike = 0
        End If

        'Account Selection
        Dim orderPersonNumber As Long = 0
        ' Single-account orders use the selected person and group number -1; group forms keep the
        ' application group number and save their size values.
        If Not Me.mIsGroupOrderForm Then
            orderPersonNumber = CLng(ticketAccountsManager.SelectedPerson)
            orderGroupNo = -1
        Else
            SaveSizeValues()
        End If

        ' A preview without a valid person number cannot be built and returns Nothing; with one,
        ' the preview is attributed to that person.
        If Not executeTheOrder AndAlso String.IsNullOrEmpty(Me.PersonNumber) Then
            Return Nothing
        ElseIf Not executeTheOrder Then
            orderPersonNumber = CLng(Me.PersonNumber)
        End If


        Dim orderProduct As String

        ' Closes and changes trade the position's own product rather than the current selection.
        If Not Me.mOperation = PTOrderOperationType.pt_change AndAlso Not Me.mOperation = PTOrderOperationType.pt_close Then
            orderProduct = mProduct
        Else
            orderProduct = mOpenPosition.Product
        End If

        Dim isOptionOrder As Boolean = optionsTabManager.IsOption

        Dim orderInputs As List(Of PTOrder.orderInputs) = GetOrderInputs(False,
                                                                         requestedPrice,
                                                                         orderProduct)

        Dim orderInputsChangePending As List(Of PTOrder.orderInputs) = Nothing

        ' A change also builds inputs flagged to use the position number, used for the replacement
        ' order after cancellation.
        If mOperation = PTOrderOperationType.pt_change Then
            orderInputsChangePending = GetOrderInputs(True,
                    requestedPrice,
                    orderProduct)
        End If

        Return New PTOrder.OrderInputData With {
                    .BuyOrSell = buyOrSell,
                    .PersonNumber = orderPersonNumber,
                    .Quantity = quantity,
                    .GroupNumber = orderGroupNo,
                    .RequestedPrice = requestedPrice,
                    .OptionType = orderOptionType,
                    .Strike = orderStrike,
                    .ExpirationDate = expirationDate,
                    .ContingentStopTimeInForce = contingentStopTimeInForce,
                    .ContingentStopRequestedPrice = contingentStopRequestedPrice,
                    .ContingentLimitTimeInForce = contingentLimitTimeInForce,
                    .ContingentLimitRequestedPrice = contingentLimitRequestedPrice,
                    .OrderInputs = orderInputs,
                    .ChangePendingOrderInputs = orderInputsChangePending}
    End Function

    ''' <summary>
    ''' Builds the multileg order set, or returns Nothing when no strategy is selected. Missing
    ''' order type or time-in-force defaults to market/GFD. SPOT and CASHSPOT produce one spot order
    ''' priced at the offer (buy) or bid (sell). Other strategies produce one option order per leg.
    ''' Close and change tickets create close orders against the position's order number instead.
    ''' </summary>
    Friend Function GetMultilegOrderInputData(ByVal buyOrSell As BridgeTraderBuyIndicator) As IOrders
        If multilegOptionsTabManager.MultilegOptionViewModel.SelectedStrategyType = -1 Then
            Return Nothing
        End If

        Dim multiLegOrders As IOrdersIndependent = New COrdersIndependent()
        Dim multiLegOptionsTabViewModel As PTPresentation.ViewModels.OrderTicketMultilegOptionsTabViewModel
        Dim orderType As BridgeTraderOrderType
        Dim timeInForce As BridgeTraderTimeInForce
        Dim orderStrategyType As Models.PTMultiLegStrategyType
        Dim orderProduct As String
        Dim isClose As Boolean = False

        multiLegOptionsTabViewModel = multilegOptionsTabManager.MultilegOptionViewModel

        orderType = BridgeTraderOrderType.MARKET
        If Not multiLegOptionsTabViewModel.SelectedOrderType Is Nothing Then
            orderType = multiLegOptionsTabViewModel.SelectedOrderType.valueObject
        End If

        timeInForce = BridgeTraderTimeInForce.GFD
        If Not multiLegOptionsTabViewModel.SelectedOrderTypeExt Is Nothing Then
            timeInForce = multiLegOptionsTabViewModel.SelectedOrderTypeExt.valueObject
        End If

        orderStrategyType = multiLegOptionsTabViewModel.SelectedStrategyType
        If Me.mOperation = PTOrderOperationType.pt_close Or Me.mOperation = PTOrderOperationType.pt_change Then
            orderProduct = mOpenPosition.Product
            isClose = True
        Else
            orderProduct = mProduct
        End If

        Select Case orderStrategyType
            Case PTMultiLegStrategyType.SPOT, PTMultiLegStrategyType.CASHSPOT
                Dim requestedPrice As Double

                If buyOrSell = BridgeTraderBuyIndicator.BUY Then
                    requestedPrice = multiLegOptionsTabViewModel.SpotQuote.Offer.Price
                Else
                    requestedPrice = multiLegOptionsTabViewModel.SpotQuote.Bid.Price
                End If

                Dim personNo As Integer
                ' Customers always trade on their own ID; other users trade on the account chosen
                ' in the selector.
                If ProTrader.Base.PTUser.currentUser.isCustomer Then
                    personNo = CInt(ProTrader.Base.PTUser.currentUser.ID)
                Else
                    personNo = CInt(ticketAccountsManager.SelectedPerson)
                End If
                Dim orderInputData As IOrder
                If isClose = False Then
                    orderInputData =
                                ApplicationModel.OrderBuilderInstance().GetOpenSpotOrder(buyOrSell,
                                                                         orderType,
                                                                         timeInForce,
                                                                         orderProduct,
                                                                         requestedPrice, CInt(multiLegOptionsTabViewModel.SpotQuantity),
                                                                         personNo,
                                                                         -1.0)

                Else
                    ' change is not valid for single leg only Close of spot at this time
                    orderInputData =
                                ApplicationModel.OrderBuilderInstance().GetCloseOrder(CInt(multiLegOptionsTabViewModel.SpotQuantity),
                                                                         CInt(mOpenPosition.OrderNumber),
                                                                         requestedPrice,
                                                                         -1.0,
                                                                         orderType,
                                                                         timeInForce)

                End If

                If Not orderInputData Is Nothing Then
                    multiLegOrders.Add(orderInputData)
                End If


            Case Else
                For Each leg As PTPresentation.ViewModels.LegViewModel In multiLegOptionsTabViewModel.Legs
                    Dim legQty As Long,
                        legOptionType As BridgeTraderOptionType,
                        maturityDate As Date,
                        requestedPrice As Double,
                        delta As Double,
                        legBuyOrSell As BridgeTraderBuyIndicator,
                        orderInputData As IOrder,
                        hedgeType As MibeVanPricesInterfaces.HedgeType

                    legQty = CLng(leg.Quantity)
                    If leg.PTOptionSide = BridgeTraderOptionType.OT_PUT Then
                        legOptionType = BridgeTraderOptionType.OT_PUT
                    Else
                        legOptionType = BridgeTraderOptionType.OT_CALL
                    End If
                    maturityDate = leg.OptionQuote.ExpirationDate

                    ' Inverse legs trade against the ticket side. For example, a SELL ticket with
                    ' an inverse leg buys that leg at the ask, using the ask-side delta.
                    If (buyOrSell = BridgeTraderBuyIndicator.BUY And Not leg.IsInverseSide) Or (buyOrSell = BridgeTraderBuyIndicator.SELL And leg.IsInverseSide) Then
                        requestedPrice = leg.OptionQuote.PriceData(MibeVanPricesInterfaces.PriceValueTypes.Ask)
                        delta = leg.OptionQuote.GreekData(GreekValueTypes.Delta, PriceValueTypes.Ask)
                        legBuyOrSell = BridgeTraderBuyIndicator.BUY
                    Else
                        requestedPrice = leg.OptionQuote.PriceData(MibeVanPricesInterfaces.PriceValueTypes.Bid)
                        delta = leg.OptionQuote.GreekData(GreekValueTypes.Delta, PriceValueTypes.Bid)
                        legBuyOrSell = BridgeTraderBuyIndicator.SELL
                    End If
                    hedgeType = MibeVanPricesInterfaces.HedgeType.NONE
                    ' The selected delta-hedge choice maps to NET, SIMPLE or no hedge.
                    If multiLegOptionsTabViewModel.SelectedDeltaHedgeType = Models.PTDeltaHedgeType.NET Then
                        hedgeType = MibeVanPricesInterfaces.HedgeType.NET
                    ElseIf multiLegOptionsTabViewModel.SelectedDeltaHedgeType = Models.PTDeltaHedgeType.SIMPLE Then
                        hedgeType = MibeVanPricesInterfaces.HedgeType.SIMPLE
                    End If
                    Dim personNo As Integer
                    If ProTrader.Base.PTUser.currentUser.isCustomer Then
                        personNo = CInt(ProTrader.Base.PTUser.currentUser.ID)
                    Else
                        personNo = CInt(ticketAccountsManager.SelectedPerson)
                    End If
                    If isClose = False Then
                        orderInputData =
                                    ApplicationModel.OrderBuilderInstance().GetOpenOptionOrder(legBuyOrSell,
                                                                             orderType,
                                                                             timeInForce,
                                                                             orderProduct,
                                                                             requestedPrice, CInt(legQty), personNo,
                                                                             leg.OptionQuote.StrikePrice, legOptionType, maturityDate, -1.0, hedgeType)
                    Else
                        orderInputData =
                                ApplicationModel.OrderBuilderInstance().GetCloseOrder(CInt(legQty),
                                                                         CInt(mOpenPosition.OrderNumber),
                                                                         requestedPrice,
                                                                         -1.0,
                                                                         orderType,
                                                                         timeInForce)
                    End If

                    ' Legs for which the builder returned Nothing are left out, so the set can
                    ' hold fewer orders than legs.
                    If Not orderInputData Is Nothing Then
                        multiLegOrders.Add(orderInputData)
                    End If
                Next
        End Select

        Return multiLegOrders
    End Function

    ''' <summary>
    ''' Dispatches on the operation. Close either executes a close or returns a close order for
    ''' margins. Change either returns a replacement preview, or executes a cancel of the pending
    ''' order and then places the replacement. Other operations open an order or return an
    ''' open-order preview. Executing paths return Nothing.
    ''' </summary>
    Private Function ProcessOrderTicket(ByVal orderData As PTOrder.OrderInputData, ByVal executeTheOrder As Boolean, ByVal orderMethod As PTOrder.orderMethods) As IOrders
        Select Case mOperation
            Case PTOrderOperationType.pt_close
                If executeTheOrder Then
                    mOrder.CloseOrder(
                            mOpenPosition.OrderNumber,
                            mOpenPosition.Product,
                            mOrderType,
                            mTimeInForce,
                            orderData.RequestedPrice, orderData.Quantity, mCommission, CLng(orderData.GroupNumber), orderData.OrderInputs, New PTOrder.extraDataParams(orderMethod), True)
                Else

                    Return PTOrder.GetCloseOrderForMarginCalculations(
                        mOpenPosition.OrderNumber,
                        mOpenPosition.Product,
                        mOrderType,
                        mTimeInForce,
                        orderData.RequestedPrice, orderData.Quantity, mCommission)

                End If
            Case PTOrderOperationType.pt_change

                If Not executeTheOrder Then
                    If optionsTabManager.IsOption Then

                        Return PTOrder.GetOpenOptionOrderForMarginCalculations(
                        orderData.BuyOrSell,
                        mOrderType,
                        mTimeInForce,
                        mProduct,
                        orderData.RequestedPrice, orderData.Quantity, orderData.PersonNumber, orderData.Strike, orderData.OptionType,
                        orderData.ExpirationDate, mCommission, orderData.GroupNumber, orderData.ChangePendingOrderInputs, orderData.ContingentStopTimeInForce, orderData.ContingentStopRequestedPrice,
                        orderData.ContingentLimitTimeInForce, orderData.ContingentLimitRequestedPrice, MibeVanPricesInterfaces.HedgeType.NONE)
                    Else
                        Return PTOrder.GetOpenSpotOrderForMarginCalculations(orderData.BuyOrSell, mOrderType, mTimeInForce, mProduct, orderData.RequestedPrice, orderData.Quantity, orderData.PersonNumber,
                            mCommission, orderData.GroupNumber, orderData.ChangePendingOrderInputs, orderData.ContingentStopTimeInForce, orderData.ContingentStopRequestedPrice,
                            orderData.ContingentLimitTimeInForce, orderData.ContingentLimitRequestedPrice)
                    End If
                Else
                    ' The account is loaded on demand because the original position is looked up
                    ' through it.
                    If mAccount Is Nothing And Not mIsGroupOrderForm Then
                        LoadAccount(mOpenPosition.AccountNumber.ToString.Trim)
                    End If

                    Dim origOrderPosition As IBTOpenPosition = Nothing
                    If mOpenPosition.isClose Then

                        origOrderPosition = mAccount.OpenPositionByPositionNumber(mOpenPosition.PositionNumber)
                    End If

                    ' Marks every per-account input as a cancellation before the pending order is
                    ' cancelled.
                    If Not orderData.OrderInputs Is Nothing Then
                        For Each oInput In orderData.OrderInputs
                            oInput.cancel_order = 1
                        Next
                    End If
                    mOrder.CancelOrder(mOpenPosition, CLng(orderData.GroupNumber), orderData.OrderInputs, New PTOrder.extraDataParams(orderMethod))

                    ' The results are copied before they are inspected. A person whose cancel
                    ' failed is removed from the replacement inputs, so no replacement is placed
                    ' for them.
                    Dim mResults As ArrayList = CType(mOrder.mOrderResults.Clone(), ArrayList)
                    Dim successfulCancelReceived As Boolean = False
                    For Each itm As IOrderResult In mResults

                        If Not itm Is Nothing Then
                            If itm.SuccessCode = PTOrder.PTActivitySuccessEnum.SUCCESS Then
                                successfulCancelReceived = True
                            Else
                                If Not orderData.ChangePendingOrderInputs Is Nothing Then
                                    Dim i As Integer
                                    Dim index As Integer = -1
                                    For i = 0 To orderData.ChangePendingOrderInputs.Count - 1
                                        If orderData.ChangePendingOrderInputs(i).person_number = CLng(itm.PersonNumber) Then
                                            index = i
                                            Exit For
                                        End If
                                    Next
                                    If index >= 0 Then
                                        orderData.ChangePendingOrderInputs.RemoveAt(index)
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' A replacement is placed only if at least one cancel succeeded. For a close
                    ' order it closes the original position again; otherwise it opens a new order
                    ' with the replacement inputs.
                    If successfulCancelReceived = True Then
                        If Not origOrderPosition Is Nothing AndAlso Not origOrderPosition.OrderNumber = 0 Then
                            mOrder.CloseOrder(
                                origOrderPosition.OrderNumber,
                                origOrderPosition.Product,
                                mOrderType,
                                mTimeInForce,
                                orderData.RequestedPrice, orderData.Quantity, mCommission, CLng(orderData.GroupNumber), orderData.ChangePendingOrderInputs, New PTOrder.extraDataParams(orderMethod), True)
                        Else
                            mOrder.OpenOrder(
                                orderData.BuyOrSell, mOrderType, mTimeInForce, mProduct, orderData.RequestedPrice, orderData.Quantity, orderData.PersonNumber, orderData.Strike, orderData.OptionType, orderData.ExpirationDate,
                                mCommission, CLng(orderData.GroupNumber), orderData.ChangePendingOrderInputs, orderData.ContingentStopTimeInForce,
                                orderData.ContingentStopRequestedPrice, orderData.ContingentLimitTimeInForce,
                                orderData.ContingentLimitRequestedPrice, New PTOrder.extraDataParams(orderMethod), MibeVanPricesInterfaces.HedgeType.NONE, True)
                        End If
                    End If
                End If
            Case Else
                If executeTheOrder Then

                    mOrder.OpenOrder(
                        orderData.BuyOrSell, mOrderType, mTimeInForce, mProduct, orderData.RequestedPrice, orderData.Quantity, orderData.PersonNumber, orderData.Strike, orderData.OptionType, orderData.ExpirationDate,
                        mCommission, CLng(orderData.GroupNumber), orderData.OrderInputs, orderData.ContingentStopTimeInForce,
                        orderData.ContingentStopRequestedPrice, orderData.ContingentLimitTimeInForce,
                        orderData.ContingentLimitRequestedPrice, New PTOrder.extraDataParams(orderMethod), MibeVanPricesInterfaces.HedgeType.NONE, True)
                Else
                    If optionsTabManager.IsOption Then

                        Return PTOrder.GetOpenOptionOrderForMarginCalculations(
                        orderData.BuyOrSell,
                        mOrderType,
                        mTimeInForce,
                        mProduct,
                        orderData.RequestedPrice, orderData.Quantity, orderData.PersonNumber, orderData.Strike, orderData.OptionType,
                        orderData.ExpirationDate, mCommission, orderData.GroupNumber, orderData.OrderInputs, orderData.ContingentStopTimeInForce, orderData.ContingentStopRequestedPrice,
                        orderData.ContingentLimitTimeInForce, orderData.ContingentLimitRequestedPrice, MibeVanPricesInterfaces.HedgeType.NONE)
                    Else
                        Return PTOrder.GetOpenSpotOrderForMarginCalculations(orderData.BuyOrSell, mOrderType, mTimeInForce, mProduct, orderData.RequestedPrice, orderData.Quantity, orderData.PersonNumber,
                            mCommission, orderData.GroupNumber, orderData.OrderInputs, orderData.ContingentStopTimeInForce, orderData.ContingentStopRequestedPrice,
                            orderData.ContingentLimitTimeInForce, orderData.ContingentLimitRequestedPrice)
                    End If
                End If
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Inspects the first result. On a price-change alert, either it is treated as a plain failure
    ''' (when TREAT_PRICE_ALERT_AS_ERROR is configured non-zero), or a non-modal question offers
    ''' resubmission at the new price. The question passes {orders, side, quantity, price, result}
    ''' for the callback. Any other first result goes straight to the results update; with no
    ''' results nothing happens.
    ''' </summary>
    Private Sub CheckForPriceAlerts(ByVal orders As IOrders, ByVal buyOrSell As BridgeTraderBuyIndicator, ByVal orderQty As Long, ByVal reqPrice As Double)
        If mOrder.mOrderResults.Count > 0 Then
            Dim orderResult As IOrderResult

            orderResult = CType(mOrder.mOrderResults.Item(0), IOrderResult)

            If Not orderResult Is Nothing AndAlso orderResult.SuccessCode = PTOrder.PTActivitySuccessEnum.failed_price_change_alert Then
                If GetIntConfigurationValue("PRODUCT_SETTINGS", "TREAT_PRICE_ALERT_AS_ERROR", 0) <> 0 Then
                    UpdateWithProcessOrderTicketResults(buyOrSell, orderQty, reqPrice)
                    Exit Sub
                End If

                UpdateCursor(Cursors.Default)
                Dim msg As String = mStrings.GetValue("do.you.want.to.resubmit.cause.price.changed") & vbCrLf & vbCrLf &
                                    mStrings.GetValue("lbl.current.value") & " " & Format.FormatPrice(orderResult.SettledPrice, mProduct, False)
                mMsgBox.QuestionStrNonModal("title.price.change.alert", msg, New Threading.WaitCallback(AddressOf OnPriceChangeAlertConfirmResult), New Object() {orders, buyOrSell, orderQty, reqPrice, orderResult})

                Exit Sub
            End If

            UpdateWithProcessOrderTicketResults(buyOrSell, orderQty, reqPrice)
        End If
    End Sub

    ''' <summary>
    ''' Handles the resubmission answer; ExtraData holds the array packed in CheckForPriceAlerts. On
    ''' Yes, a single open or close order is repriced at the settled price and sent again, keeping
    ''' the order gate held, since its result comes back through the status event. Any other answer
    ''' reports results at the original price and resets the form.
    ''' </summary>
    Private Sub OnPriceChangeAlertConfirmResult(ByVal state As Object)
        Dim priceAlertResult As Models.Logger.MessageBoxResults = Nothing

        Try
            priceAlertResult = TryCast(state, Models.Logger.MessageBoxResults)

            If priceAlertResult IsNot Nothing Then
                Try
                    Dim newPrice As Double = CDbl(priceAlertResult.ExtraData(3))

                    If (priceAlertResult.Result = MsgBoxResult.Yes) Then
                        Dim resubmitOrders As IOrders = CType(priceAlertResult.ExtraData(0), IOrders)
                        newPrice = CType(priceAlertResult.ExtraData(4), IOrderResult).SettledPrice
                        UpdateCursor(Cursors.WaitCursor)

                        If resubmitOrders.Count = 1 AndAlso TypeOf resubmitOrders(0) Is IOrderOpen Then
                            CType(resubmitOrders(0), IOrderOpen).RequestedPrice = newPrice
                        ElseIf resubmitOrders.Count = 1 AndAlso TypeOf resubmitOrders(0) Is IOrderClose Then
                            CType(resubmitOrders(0), IOrderClose).RequestedPrice = newPrice
                        End If

                        mOrder.BTLPlaceOrder(resubmitOrders, Nothing, True)
                    Else
                        Dim orderBuyOrSell As BridgeTraderBuyIndicator = CType(CInt(priceAlertResult.ExtraData(1)), BridgeTraderBuyIndicator)
                        Dim orderQty As Long = CLng(priceAlertResult.ExtraData(2))

                        UpdateWithProcessOrderTicketResults(orderBuyOrSell, orderQty, newPrice)
                    End If
                Catch ex As Exception
                    Me.AlertException(ex)
                    If priceAlertResult.Result = MsgBoxResult.Yes Then Me.ResetForm()
                End Try
            End If

        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            If priceAlertResult Is Nothing OrElse priceAlertResult.Result <> MsgBoxResult.Yes Then
                Me.ResetForm()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Turns mOrder's results into status text and returns whether all succeeded. Failures map to
    ''' specific messages, and the first failure returns False. Successful closes shrink the
    ''' closable quantity; example: LotSizeMax 10 and quantity 4 gives 6. ResetForm always runs at
    ''' the end, which releases the order gate.
    ''' </summary>
    Private Function UpdateWithProcessOrderTicketResults(ByVal buyOrSell As BridgeTraderBuyIndicator, ByVal orderQty As Long, ByVal reqPrice As Double) As Boolean
        If mIsFormInitialized = False Then
            Return False
        End If

        Try
            Dim message As String = String.Empty
            Dim errorcode As String = String.Empty
            Dim result As String = String.Empty
            If Not mIsGroupOrderForm Then

                For Each mResult As IOrderResult In mOrder.mOrderResults
                    If mResult Is Nothing Then
                        orderTicketViewModel.Status = mStrings.GetValue("error.unknown.order.result")
                        Return False
                    End If

                    ' need to see if this is correct when orderType = market
                    If mResult.SuccessCode = PTOrder.PTActivitySuccessEnum.SUCCESS Then
                        If mResult.ProcessIndicator = BridgeTraderProcessIndicator.Cancelled Then
                            result = mStrings.GetValue("status.order.sucess.cancelled")
                        Else
                            result = mStrings.GetValue("status.order.sucess.processed")
                            If Not mOpenPosition Is Nothing AndAlso Me.mOperation = PTOrderOperationType.pt_close Then
                                If orderTicketViewModel.IsCashTabVisible Then
                                    cashTabManager.UpdateLotSizeDataForCloseOrder(orderTicketViewModel.CashTab.LotSizeMax - orderQty)
                                Else
                                    optionsTabManager.UpdateLotSizeDataForCloseOrder(orderTicketViewModel.OptionsTab.LotSizeMax - orderQty)
                                    multilegOptionsTabManager.UpdateLotSizeDataForCloseOrder(orderTicketViewModel.MultilegOptionsTab.LotSizeMax - orderQty)
                                End If

                            End If
                        End If

                        ' Non-market orders other than one-cancels-other report the requested
                        ' price; one-cancels-other reports the settled price; market orders get no
                        ' price text.
                        If Me.mOrderType <> BridgeTraderOrderType.MARKET AndAlso mOrderType <> BridgeTraderOrderType.OneCancelsOther Then
                            message = mStrings.GetValue("lbl.order.form.requested") & " " & mStrings.GetValue("lbl.at.symbol") & " " & Format.FormatPrice(reqPrice, mProduct, False)
                        ElseIf Me.mOrderType <> BridgeTraderOrderType.MARKET Then
                            message = mStrings.GetValue("lbl.order.form.filled") & " " & mStrings.GetValue("lbl.at.symbol") & " " & Format.FormatPrice(mResult.SettledPrice, mProduct, False)
                        End If

                        orderTicketViewModel.Status = result & " (" & mResult.TransactionNumber.ToString() & ") " & message
                    Else
                        Dim tempResult As String = mStrings.GetValue("error.order.failed") + Environment.NewLine
                        If mResult.SuccessCode = PTOrder.PTActivitySuccessEnum.STS_CURRENT_FUNCTIONALITY_DISABLED Then       ' Trading is disabled.
                            errorcode = mStrings.GetValue("error.trading.is.disabled")
                        ElseIf mResult.SuccessCode = PTOrder.PTActivitySuccessEnum.failed_price_change_alert Then
                            ' A price-change alert on a stop/limit order re-runs the stop/limit
                            ' check at the settled price so the user sees the allowed range.
                            If Me.mOrderType <> BridgeTraderOrderType.MARKET Then
                                Dim bIsBuy As Boolean
                                errorcode = mStrings.GetValue("error.invalid.stop.limit.price")

                                bIsBuy = buyOrSell = BridgeTraderBuyIndicator.BUY

                                If orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab Then
                                    ValidStopLimit(Me.mOrderType, bIsBuy, mResult.SettledPrice, PTTicketTabManager.UpDownControlIds.CashLimit, Me.mOperation, False)
                                Else
                                    ValidStopLimit(Me.mOrderType, bIsBuy, mResult.SettledPrice, PTTicketTabManager.UpDownControlIds.OptionsLimit, Me.mOperation, False)
                                End If
                            Else
                                errorcode = mStrings.GetValue("error.invalid.price")
                            End If
                        ElseIf mResult.ProcessIndicator = BridgeTraderProcessIndicator.CanNotBeCancelledAlreadyFilled Then
                            errorcode = mStrings.GetValue("error.cannot.cancel.pending.already.filled")
                        ElseIf mResult.ProcessIndicator = BridgeTraderProcessIndicator.CannotCreateUnmatchedCashOrder Then
                            errorcode = mStrings.GetValue("error.cannot.place.unmatched.cash.transaction")
                        ElseIf mResult.SuccessCode = 58 Then
                            errorcode = mStrings.GetValue("error.settings.updated")
                        Else
                            'if failed for other reason then get the string associated with the cause
                            errorcode = PTOrder.ResultToString(CType(mResult.SuccessCode, PTOrder.PTActivitySuccessEnum), mStrings)
                            If mResult.SuccessCode = 77 Then
                                tempResult = ""
                            End If
                        End If
                        result = tempResult + errorcode

                        orderTicketViewModel.Status = result
                        Return False
                    End If
                Next
            Else
                ' Group forms let the overridable grid update judge success. A successful group
                ' close or change clears the position.
                mEnableBuySellButtons = False

                Dim bIsGroupTradeCloseSuccess As Boolean = False

                bIsGroupTradeCloseSuccess = UpdateGroupOrderGrid(mOrder, buyOrSell)

                ' if Group Order Full Close AndAlso Group Order results are successful
                ' Close Ticket Form
                If (Me.mOperation = PTOrderOperationType.pt_close Or Me.mOperation = PTOrderOperationType.pt_change) And bIsGroupTradeCloseSuccess Then
                    mOpenPosition = Nothing

                End If
            End If

            ' After an opening order the active tab's lot size returns to the default order size.
            If Not Me.mOperation = PTOrderOperationType.pt_close And
               Not Me.mOperation = PTOrderOperationType.pt_change AndAlso
               Not mIsGroupOrderForm Then
                GetSelectedOrderTab.LotSize = CLng(mUserAcc.tradingDefaults.orderSize)
            End If

            mProcessedOrder = True

            Return True
        Finally
            Me.ResetForm()
        End Try
    End Function

    ''' <summary>
    ''' Receives each placement result. A reported exception alerts and resets. For changes, a lone
    ''' cancel or a group cancel ends here with a reset, because only the replacement result is
    ''' meaningful. Otherwise the side, quantity and price are taken from the single open or close
    ''' order and passed to CheckForPriceAlerts.
    ''' </summary>
    Private Sub mOrder_BTLPlaceOrderStatus(sender As Object, e As PTOrder.BTLPlaceOrderStatusEventArgs) Handles mOrder.BTLPlaceOrderStatus
        Dim buyOrSell As BridgeTraderBuyIndicator
        Dim bIsError As Boolean = False
        Dim qty As Long
        Dim price As Double

        Try

            If String.IsNullOrEmpty(e.ExceptionMessage) Then
                Try
                    buyOrSell = BridgeTraderBuyIndicator.BUY

                    ' Changing a close order whose position is long means the replacement sells.
                    ' The position reference is dropped afterwards.
                    If Me.mOperation = PTOrderOperationType.pt_change Then
                        If e.Orders.Count = 1 AndAlso TypeOf e.Orders.Item(0) Is IOrderCancel Then
                            bIsError = True
                            Return
                        ElseIf TypeOf e.Orders Is IOrdersGroupClose AndAlso ProTrader.Base.PTOrder.IsGroupCancel(CType(e.Orders, IOrdersGroupClose)) Then
                            bIsError = True
                            Return
                        ElseIf Not Me.mOpenPosition Is Nothing AndAlso Me.mOpenPosition.isClose Then
                            Dim pos As IBTOpenPosition

                            pos = mAccount.OpenPositionByPositionNumber(Me.mOpenPosition.PositionNumber)
                            If Not pos Is Nothing AndAlso pos.isBuy Then
                                buyOrSell = BridgeTraderBuyIndicator.SELL
                            End If
                        End If

                        mOpenPosition = Nothing
                    ElseIf Not Me.mOpenPosition Is Nothing AndAlso Me.mOpenPosition.isBuy Then
                        buyOrSell = BridgeTraderBuyIndicator.SELL
                    End If

                    ' Sets of more than one order leave quantity and price at 0.
                    If e.Orders.Count = 1 AndAlso TypeOf e.Orders.Item(0) Is IOrderOpen Then
                        Dim order As IOrderOpen

                        order = CType(e.Orders.Item(0), IOrderOpen)
                        buyOrSell = order.BuyIndicator
                        qty = order.Quantity
                        price = order.RequestedPrice.GetValueOrDefault()
                    ElseIf e.Orders.Count = 1 AndAlso TypeOf e.Orders.Item(0) Is IOrderClose Then
                        Dim order As IOrderClose

                        order = CType(e.Orders.Item(0), IOrderClose)
                        qty = order.Quantity.Value
                        price = order.RequestedPrice.GetValueOrDefault()
                    End If

                    CheckForPriceAlerts(e.Orders, buyOrSell, qty, price)
                Catch ex2 As Exception
                    bIsError = True
                    AlertException(ex2)
                End Try
            Else
                bIsError = True
                AlertException(New Exception(e.ExceptionMessage))
            End If
        Finally
            ' Only error paths reset here; success paths reset inside the results update.
            If bIsError Then
                ResetForm()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Overridable hooks for group forms; the defaults save nothing, supply no per-account inputs
    ''' and report no group success.
    ''' </summary>
    Protected Overridable Sub SaveSizeValues()
    End Sub

    Protected Overridable Function GetOrderInputs(bUsePositionNumber As Boolean, dblRequestedPrice As Double, strSymbol As String) As List(Of PTOrder.orderInputs)
        Return Nothing
    End Function

    Protected Overridable Function UpdateGroupOrderGrid(ByRef objOrder As PTOrder, buyOrSell As BridgeTraderBuyIndicator) As Boolean
        Return False
    End Function

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' Predicate for List.Find; it compares an instrument against symbolToFind, set by
    ''' GetCurrencyPair or SearchSymbol.
    ''' </summary>
    Public Function FindName(ByVal instrument As Instrument) As Boolean
        Return PTApplication.FindName(instrument, Me.symbolToFind)
    End Function

#End Region

#Region "Interface ProTrader.Base.IOrderForm"
    ''' <summary>
    ''' Shows the form in the main window under a new form id and registers it with the workspace's
    ''' main group under the same id.
    ''' </summary>
    Private Sub DisplayForm() Implements ProTrader.Base.IOrderForm.DisplayForm
        Dim formId As Guid = ProTrader.Main.Main.workspace.mainGroup.GetNewFormId()

        Main.Main.mainForm.DisplayForm(CType(Me, Form), formId)

        ProTrader.Main.Main.workspace.mainGroup.AddForm(Me, GetType(workspace.PTWorkspaceWinOrderTicketView), formId)

    End Sub
#End Region

#Region " Price Update Handlers "

    Public Enum StatusIds
        ServerIsNotResponding
        Empty
        ProcessingRequest
        OrderFailed
        OrderSuccessProcessed
    End Enum

    ''' <summary>
    ''' Detail follows the failed text after a space but is appended directly to the success text.
    ''' </summary>
    Public Sub UpdateStatus(ByVal statusId As StatusIds, Optional ByVal detail As String = "")
        Select Case statusId
            Case StatusIds.ServerIsNotResponding
                orderTicketViewModel.Status = mStrings.GetValue("error.server.is.not.responding")
            Case StatusIds.Empty
                orderTicketViewModel.Status = String.Empty
            Case StatusIds.ProcessingRequest
                orderTicketViewModel.Status = mStrings.GetValue("status.processing.request")
            Case StatusIds.OrderFailed
                orderTicketViewModel.Status = mStrings.GetValue("error.order.failed") & " " & detail
            Case StatusIds.OrderSuccessProcessed
                orderTicketViewModel.Status = mStrings.GetValue("status.order.sucess.processed") & detail
        End Select
    End Sub

    Public Sub UpdateStatus(ByVal statusMessage As String)
        orderTicketViewModel.Status = statusMessage
    End Sub

    ''' <summary>
    ''' A Nothing additionalInfo shows only the resource text.
    ''' </summary>
    Public Sub UpdateStatus(ByRef resourceKey As String, ByVal additionalInfo As String)
        If additionalInfo Is Nothing Then
            orderTicketViewModel.Status = mStrings.GetValue(resourceKey)
        Else
            orderTicketViewModel.Status = mStrings.GetValue(resourceKey) & additionalInfo
        End If
    End Sub

    ''' <summary>
    ''' A close deferred by FormClosing takes priority; when it runs, queued update events stay in
    ''' the list.
    ''' </summary>
    Private Sub ProcessPendingEvents()
        If mPendingFormCloseEvent AndAlso (Not mClosedForm) Then
            CloseDockWindow()
            Exit Sub
        End If

        ProcessPTFormOrderUpdateEvents()
    End Sub

    Private Sub ProcessPTFormOrderUpdateEvents()
        If mPendingEventList.Count > 0 Then
            Dim pendingEvents As List(Of PTOrderFormPendingEvents)

            ' Iterates over a copy so entries can be removed during the loop. Each replay is
            ' queued with BeginInvoke, so it runs after the current handler returns.
            ' AccountRequestFailed entries are not replayed or removed.
            pendingEvents = mPendingEventList.ToList()

            For Each pendingEvent As PTOrderFormPendingEvents In pendingEvents
                Select Case pendingEvent
                    Case PTOrderFormPendingEvents.PriceUpdate
                        MyBase.BeginInvoke(mUpdatePriceDelegate,
                                            mApplicationPriceUpdateParametersArray)
                        mPendingEventList.Remove(PTOrderFormPendingEvents.PriceUpdate)
                    Case PTOrderFormPendingEvents.AccountUpdate
                        MyBase.BeginInvoke(mAccountUpdateDelegate,
                                            mAccountUpdateDelegateParametersArray)
                        mPendingEventList.Remove(PTOrderFormPendingEvents.AccountUpdate)
                    Case PTOrderFormPendingEvents.AccountRequestFailed
                    Case PTOrderFormPendingEvents.UpdateLanguage
                        Me.BeginInvoke(New MethodInvoker(AddressOf UpdateLanguage))
                        mPendingEventList.Remove(PTOrderFormPendingEvents.UpdateLanguage)
                End Select
                ApplicationModel.Logger.WriteToLog("PTFormOrderTicketView.ProcessPTFormOrderUpdateEvents_" & pendingEvent.ToString, LogLevel.Debug)
            Next
        End If
    End Sub

    Private Sub CloseDockWindow()
        If Not Me.Tag Is Nothing AndAlso TypeOf Me.Tag Is FormSettings AndAlso Not CType(Me.Tag, FormSettings).AssociatedDockWindow Is Nothing Then
            ' Clears the cancelled marker so the dock window's close is not treated as refused
            ' again.
            CType(Me.Tag, FormSettings).IsFormCloseCancelled = False
            CType(Me.Tag, FormSettings).AssociatedDockWindow.Close()
            ApplicationModel.Logger.WriteToLog(Me.GetType.ToString & ".CloseDockWindow", LogLevel.Debug)
        End If
    End Sub

    ''' <summary>
    ''' After a price configuration change, strikes are recomputed, quantity totals refreshed, and
    ''' (with a product) expiry sizes and multileg drop-downs revalidated.
    ''' </summary>
    Protected Overrides Sub PriceConfigChange()
        UpdateStrikesOnConfigChange()
        cashTabManager.UpdateTotalQty()
        optionsTabManager.UpdateTotalQty()
        If Not String.IsNullOrEmpty(mProduct) Then
            optionsTabManager.ValidateExpirySize()
            If multilegOptionsTabManager.MultilegOptionViewModel.IsMultilegEnabled Then
                multilegOptionsTabManager.ValidateExpirySize()
                multilegOptionsTabManager.SetDropDownsOnConfigChange()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Forces a strike recompute on a price update that ignores visibility and only logs errors.
    ''' </summary>
    Public Sub UpdateStrikesOnConfigChange()
        mUpdateStrikeParam = True

        UpdatePrice(Nothing, True, False)
    End Sub

    ''' <summary>
    ''' Closes the hosting dock window when the ticket view asks to close.
    ''' </summary>
    Private Sub OnTicketViewClose(ByVal sender As Object, ByVal e As EventArgs)
        If Not Me.Tag Is Nothing AndAlso TypeOf Me.Tag Is FormSettings AndAlso Not CType(Me.Tag, FormSettings).AssociatedDockWindow Is Nothing Then
            CType(Me.Tag, FormSettings).AssociatedDockWindow.Close()
        End If
    End Sub

    ''' <summary>
    ''' A form whose initialization failed in OnLoadCore closes as soon as it is shown. Otherwise
    ''' the first price is loaded now that the form is visible.
    ''' </summary>
    Private Sub PTFormOrderTicketView_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If mCloseForm Then
            Me.Close()
            Exit Sub
        End If

        UpdatePrice(Nothing, True, False)
        formShown = True
    End Sub

    Private Sub PTFormOrderTicketView_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A close already cancelled elsewhere is respected unless this form itself requested
        ' closing.
        If e.Cancel And Not mCloseForm Then
            Exit Sub
        End If

        ' A close during UpdatePrice or AccountUpdate is refused and remembered;
        ' ProcessPendingEvents closes the dock window once the update finishes.
        If mPTFormUpdateInProgress Then
            If Not Me.Tag Is Nothing AndAlso TypeOf Me.Tag Is FormSettings Then
                CType(Me.Tag, FormSettings).IsFormCloseCancelled = True
            End If
            e.Cancel = True
            mPendingFormCloseEvent = True
            ApplicationModel.Logger.WriteToLog("PTFormOrderTicketView_FormClosing_UpdateInProgress_CloseCancelled", LogLevel.Debug)
            Exit Sub
        End If

        ' Cleanup runs once: managers closed, event handlers removed, throttling for the product
        ' restored and the order object disposed. mClosedForm is set even if cleanup throws.
        If mClosedForm = True Then Exit Sub
        Try
            Me.Cursor = Cursors.WaitCursor

            If Not cashTabManager Is Nothing Then cashTabManager.Close()

            If Not optionsTabManager Is Nothing Then optionsTabManager.Close()

            If Not multilegOptionsTabManager Is Nothing Then multilegOptionsTabManager.Close()

            If Not orderTicketViewModel Is Nothing Then RemoveHandler orderTicketViewModel.ProductSelectionChanged, AddressOf OnProductSelectionChanged

            If Not mAccount Is Nothing Then RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
            RemoveHandler ProTrader.Main.Main.ptApplication.OnPriceInitializationProgress, AddressOf Application_OnPriceInitializationProgress
            If mProduct IsNot Nothing AndAlso mProduct.Length > 0 Then
                ProTrader.Main.Main.ptApplication.ThrottleResetToDefault(mProduct)
            End If

            mOrder.Dispose()

            Me.Cursor = Cursors.Default

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.LogErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
            mClosedForm = True
            ApplicationModel.Logger.WriteToLog("PTFormOrderTicketView_FormClosing_CleanUpDone", LogLevel.Debug)
        End Try
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Suffix for close/change titles: the group order number on group forms, otherwise the
    ''' position's order number, and empty without a position.
    ''' </summary>
    Private ReadOnly Property OrderNumberText() As String
        Get
            If Not mOpenPosition Is Nothing Then
                If mIsGroupOrderForm Then
                    Return mOpenPosition.GroupOrderNumber.ToString
                Else
                    Return mOpenPosition.OrderNumber.ToString
                End If
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Close and change have fixed titles. A creation ticket with a product shows the creation
    ''' prefix followed by the product's display name, falling back to the plain creation title.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Try
                Select Case mOperation
                    Case PTOrderOperationType.pt_close
                        Return mCloseTitle
                    Case PTOrderOperationType.pt_change
                        Return mChangeTitle
                End Select

                If Not orderTicketViewModel Is Nothing AndAlso orderTicketViewModel.ProductSelectedIndex >= 0 Then
                    Return mCreateTitle_ & Products.ProductList.Item(orderTicketViewModel.ProductSelectedIndex).display
                End If
                Return mCreateTitle
            Catch ex As Exception
                Return mCreateTitle
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Try
                Select Case mOperation
                    Case PTOrderOperationType.pt_close, PTOrderOperationType.pt_change
                        Return DefaultTitle & OrderNumberText
                End Select

                Return DefaultTitle
            Catch ex As Exception
                Return DefaultTitle
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Forms restored by a workspace are not initialized by a caller, so they initialize here with
    ''' the user's default operation. If initialization still failed, the form is marked to close
    ''' and the Shown handler closes it. Otherwise the WPF view is attached, scroll changes are
    ''' hooked to resizing, the window is sized, and a spot-limit opening is applied.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        Try
            If createdByWorkspaceLoad And Not mIsFormInitialized Then
                Dim defaultOperationType As PTOrderOperationType
                defaultOperationType = ProTrader.Main.Main.GetUserOperationType()
                InitializeForm(defaultOperationType)
            End If
        Catch ex As Exception
            mMsgBox.LogErrorMsg(ex)
        End Try

        If Not mIsFormInitialized Then
            mMsgBox.LogErrorMsg(New Exception("Order Ticket View not initialized"))
            mCloseForm = True
            mClosing = True
            Exit Sub
        End If

        ElementHost.Child = Me.orderTicketView

        AddHandler Me.orderTicketView.SizeChanged, AddressOf OnTicketViewSizeChanged
        AddHandler Me.orderTicketViewModel.ScrollChanged, AddressOf TicketViewScrollChanged

        SetWindowHeight()

        If mOpenAsSpotLimitOrder Then
            ProcessOpenAsSpotLimitOrder()
        End If

        mFormLoaded = True

    End Sub

    Private Sub OnTicketViewSizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs)
    End Sub

    ''' <summary>
    ''' Queues SetWindowHeight on the form thread. The resize happens only if
    ''' IsTicketViewScrollExtentChanged was set; otherwise only the scroll-bar mode is reset.
    ''' </summary>
    Public Sub TicketViewScrollChanged(sender As Object, e As EventArgs)
        If Me.IsHandleCreated Then
            Me.BeginInvoke(New MethodInvoker(AddressOf SetWindowHeight), New Object() {})
        End If
    End Sub

    ''' <summary>
    ''' Only updates for the current product reach this form.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(Symbol As ISymbol) As Boolean
        If Symbol.Symbol = mProduct Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Live prices are skipped while the cash tab, or the options tab for every other tab, has a
    ''' limit or stop order selected. Otherwise UpdatePrice is queued on the form thread without
    ''' ignoring visibility and without error dialogs.
    ''' </summary>
    Protected Overrides Sub OnFormUpdatePriceCore(companyPrice As ICompanyPrices)
        If orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab Then
            Dim orderType As BridgeTraderOrderType = orderTicketViewModel.CashTab.SelectedOrderType.valueObject

            If orderType = BridgeTraderOrderType.LIMIT Then
                Exit Sub
            ElseIf orderType = BridgeTraderOrderType.STOP Then
                Exit Sub
            End If
        Else
            Dim orderType As BridgeTraderOrderType = orderTicketViewModel.OptionsTab.SelectedOrderType.valueObject

            If orderType = BridgeTraderOrderType.LIMIT OrElse orderType = BridgeTraderOrderType.STOP Then
                Exit Sub
            End If
        End If

        Try
            If Me.IsHandleCreated AndAlso Not Me.IsDisposed Then
                Me.BeginInvoke(mUpdatePriceDelegate,
                        companyPrice, False, False)
            End If
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Applies an account change. It reuses the pending-event pattern of UpdatePrice: a call made
    ''' during another update is deferred and replayed. It refreshes the position by order number,
    ''' recomputes buttons and, for changes, the lot-size data. An exception carried in the event
    ''' arguments is rethrown and reported as a debug message.
    ''' </summary>
    Private Sub AccountUpdate(e As accountUpdateEventArgs)
        If mClosing OrElse mApplication.running = False Then
            Exit Sub
        End If

        If mPTFormUpdateInProgress Then
            If Not mPendingEventList.Contains(PTOrderFormPendingEvents.AccountUpdate) Then
                mPendingEventList.Add(PTOrderFormPendingEvents.AccountUpdate)
            End If

            mAccountUpdateDelegateParametersArray(0) = e
            ApplicationModel.Logger.WriteToLog("PTFormOrderTicketView.AccountUpdate_Pending", LogLevel.Info)

            Exit Sub
        End If

        ApplicationModel.Logger.WriteToLog(String.Format("PTFormOrderTicketView_Account_OnUpdate{0}", If(String.IsNullOrEmpty(e.ReloadReason), "", String.Format("({0})", e.ReloadReason))), LogLevel.Debug)

        Try
            If Not e.Exception Is Nothing Then
                Throw New Exception("AccountUpdate() exception: " & e.Exception.Message, e.Exception)
            End If

            mPTFormUpdateInProgress = True

            If mOrderNumber > 0 And Not mIsGroupOrderForm And Not mAccount Is Nothing Then
                mOpenPosition = mAccount.OpenPosition(mOrderNumber)

                BuySellButtonEnabled()

                If mOperation = PTOrderOperationType.pt_change Then
                    cashTabManager.UpdateLotSizeData()
                    optionsTabManager.UpdateLotSizeData()
                    multilegOptionsTabManager.UpdateLotSizeData()
                End If
            End If
        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "PTFormOrderTicketView.AccountUpdate")
        Finally
            mPTFormUpdateInProgress = False
            ProcessPendingEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Marshals account updates onto the form thread while the form still has a live handle.
    ''' </summary>
    Protected Overridable Sub Account_OnUpdate(e As accountUpdateEventArgs)
        If Me.IsHandleCreated AndAlso Not Me.IsDisposed Then
            Me.BeginInvoke(mAccountUpdateDelegate,
                    e)
        End If
    End Sub

    Public Property StrategyType() As PTMultiLegStrategyType
        Get
            Return multilegOptionsTabManager.MultilegOptionViewModel.SelectedStrategyType()
        End Get

        Friend Set(ByVal value As PTMultiLegStrategyType)
            ' ShowMultilegTicket is a local False, so the setter acts only with the multileg
            ' ticket: it sets the strategy and selects the multileg tab.
            Dim ShowMultilegTicket As Boolean = False

            If ProTrader.Main.Main.ptApplication.UseMultiLegTicket Or ShowMultilegTicket Then
                multilegOptionsTabManager.SetStrategyType(value)

                If orderTicketViewModel.SelectedTab <> PTPresentation.ViewModels.TicketViewModel.Tabs.MultilegOptionsTab Then
                    orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.MultilegOptionsTab
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Empty when no view model exists or nothing is selected; otherwise the symbol value of the
    ''' selected product.
    ''' </summary>
    Public ReadOnly Property Product() As String
        Get
            If orderTicketViewModel Is Nothing OrElse orderTicketViewModel.ProductSelectedIndex < 0 Then
                Return String.Empty
            End If

            Return Products.ProductList(orderTicketViewModel.ProductSelectedIndex).value
        End Get
    End Property

    Public ReadOnly Property OperationType() As PTOrderOperationType
        Get
            Return mOperation
        End Get
    End Property

    ''' <summary>
    ''' Close and change buy only when the position is a sell, and pt_buy and pt_long_sell count as
    ''' buys. Any other operation is a buy unless IsSell says otherwise, so pt_buy_and_sell and
    ''' pt_price_quote report True.
    ''' </summary>
    Public ReadOnly Property IsBuy() As Boolean
        Get
            Select Case mOperation
                Case PTOrderOperationType.pt_close
                    Return (Not mOpenPosition Is Nothing AndAlso mOpenPosition.isSell)
                Case PTOrderOperationType.pt_buy
                    Return True
                Case PTOrderOperationType.pt_long_sell
                    Return True
                Case PTOrderOperationType.pt_change
                    Return (Not mOpenPosition Is Nothing AndAlso mOpenPosition.isSell)
                Case Else
                    Return Not IsSell
            End Select
        End Get
    End Property

    Private ReadOnly Property IsSell() As Boolean
        Get
            Select Case mOperation
                Case PTOrderOperationType.pt_close
                    Return (Not mOpenPosition Is Nothing AndAlso mOpenPosition.isBuy)
                Case PTOrderOperationType.pt_short_sell
                    Return True
                Case PTOrderOperationType.pt_sell
                    Return True
                Case PTOrderOperationType.pt_change
                    Return (Not mOpenPosition Is Nothing AndAlso mOpenPosition.isBuy)
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Operations for which both buy and sell buttons are offered.
    ''' </summary>
    Private ReadOnly Property IsBuyOrSell() As Boolean
        Get
            Select Case mOperation
                Case PTOrderOperationType.pt_price_quote
                    Return True
                Case PTOrderOperationType.pt_buy_and_sell
                    Return True
                Case PTOrderOperationType.pt_sell_and_buy
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property LastBid() As Double
        Get
            Return mLastBid
        End Get
    End Property

    Public ReadOnly Property LastAsk() As Double
        Get
            Return mLastAsk
        End Get
    End Property

    Public ReadOnly Property OpenPosition() As IBTOpenPosition
        Get
            Return mOpenPosition
        End Get
    End Property

    Public Property UpdateStrikeParam() As Boolean
        Get
            Return mUpdateStrikeParam
        End Get
        Set(ByVal Value As Boolean)
            mUpdateStrikeParam = Value
        End Set
    End Property

    Public Property SearchSymbol() As String
        Get
            Return symbolToFind
        End Get
        Set(value As String)
            symbolToFind = value
        End Set
    End Property

    Public ReadOnly Property Instruments() As List(Of Instrument)
        Get
            Return instrumentList
        End Get
    End Property

    Public ReadOnly Property OptionType() As mibevanOptionType
        Get
            Return mOptionType
        End Get
    End Property

    Public ReadOnly Property Tenor() As String
        Get
            Return mTenor
        End Get
    End Property

    ''' <summary>
    ''' Holds -99 when the ticket was opened without a strike.
    ''' </summary>
    Public Property Strike() As Double
        Get
            Return (mStrike)
        End Get
        Set(ByVal value As Double)
            mStrike = value
        End Set
    End Property

    Public ReadOnly Property IsFormInitialized() As Boolean
        Get
            Return mIsFormInitialized
        End Get
    End Property

    Public ReadOnly Property IsFormShown() As Boolean
        Get
            Return formShown
        End Get
    End Property

    ''' <summary>
    ''' Reads the order-type index of the active tab (-1 without a view model). Writing sets the
    ''' same index on all three tabs.
    ''' </summary>
    Public Property OrderTypeIndex() As Integer
        Get
            If orderTicketViewModel Is Nothing Then Return -1

            If orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.CashTab Then
                Return orderTicketViewModel.CashTab.OrderTypeSelectedIndex
            ElseIf orderTicketViewModel.SelectedTab = PTPresentation.ViewModels.TicketViewModel.Tabs.OptionsTab Then
                Return orderTicketViewModel.OptionsTab.OrderTypeSelectedIndex
            Else
                Return orderTicketViewModel.MultilegOptionsTab.OrderTypeSelectedIndex
            End If
        End Get
        Set(ByVal value As Integer)

            If Not orderTicketViewModel Is Nothing Then
                orderTicketViewModel.CashTab.OrderTypeSelectedIndex = value
                orderTicketViewModel.OptionsTab.OrderTypeSelectedIndex = value
                orderTicketViewModel.MultilegOptionsTab.OrderTypeSelectedIndex = value
            End If
        End Set
    End Property

    Public ReadOnly Property IsOrderProcessed As Boolean
        Get
            Return mProcessedOrder
        End Get
    End Property

    ''' <summary>
    ''' Without the account panel, the order is for the logged-in user. With it, only a selected
    ''' person that parses as a 64-bit number is returned; otherwise the result is empty, which
    ''' stops previews in GetOrderInputData.
    ''' </summary>
    Public ReadOnly Property PersonNumber() As String
        Get
            If Not orderTicketViewModel Is Nothing AndAlso Not orderTicketViewModel.AccountsSelector Is Nothing Then
                If Not orderTicketViewModel.AccountsSelector.IsDisplayAccountPanelVisible Then
                    Return PTUser.currentUser.ID
                Else
                    If ticketAccountsManager IsNot Nothing AndAlso ticketAccountsManager.SelectedPerson IsNot Nothing Then
                        Dim parsedPerson As Int64
                        If Int64.TryParse(ticketAccountsManager.SelectedPerson, parsedPerson) Then Return ticketAccountsManager.SelectedPerson

                        Return String.Empty
                    End If
                    Return String.Empty
                End If
            End If
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property AccountManager() As PTTicketAccountsManager
        Get
            Return ticketAccountsManager
        End Get
    End Property

    Public ReadOnly Property Account() As IBTAccount
        Get
            Return mAccount
        End Get
    End Property

#End Region

End Class

End Namespace
