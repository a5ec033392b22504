Imports ProTrader.Base
Imports BridgeTraderInterfaces

Namespace Forms
''' <summary>
''' Places a batch of orders (several legs, a tool's Execute, a multiple close) and lists each order
''' with its result as the bridge reports it. A close or cancel row shows the product and side of the position it acts on,
''' found in the account the caller names (the open positions window's).
''' </summary>
Public Class PTFormOrderResult
    Inherits PTForm

    ''' <summary>
    ''' One row per order in mOrders, in the same order. The status handler finds a row's order by
    ''' its index.
    ''' </summary>
    Friend WithEvents PTOrderResultGrid As DataGridView
    ''' <summary>
    ''' WithEvents is what attaches mOrder_BTLPlaceOrderStatus. The PTOrder is created in the
    ''' constructor and disposed in OnFormClosed, so it lives exactly as long as the form.
    ''' </summary>
    Private WithEvents mOrder As PTOrder
    ''' <summary>
    ''' The orders are read three times: to build the rows in OnLoadCore, to be sent in OnShown, and
    ''' as the fallback batch when a status event carries no orders.
    ''' </summary>
    Private mOrders As IOrders
    ''' <summary>
    ''' Both OnLoadCore and OrderCells read this flag. Cells are added by position, so the two must
    ''' agree or every later cell shifts into the wrong column.
    ''' </summary>
    Private mShowOrderTypeAndPrice As Boolean
    Private mOrderMethod As PTOrder.orderMethods
    ''' <summary>
    ''' When not empty, this text is shown as the order type of every row, in place of each order's
    ''' own type and time in force.
    ''' </summary>
    Private mOrderType As String
    ''' <summary>
    ''' Used only to find the position that a close or cancel row acts on. When it is Nothing, those
    ''' rows get no product and no side.
    ''' </summary>
    Private mAccount As IBTAccount

    Public Sub New(LoadedByWorkspace As Boolean, dockableWindow As Boolean, orders As IOrders, showOrderTypeAndPrice As Boolean, orderMethod As PTOrder.orderMethods, orderType As String, Optional account As IBTAccount = Nothing)
        MyBase.New(LoadedByWorkspace, dockableWindow)
        InitializeComponent()
        mOrders = orders
        mShowOrderTypeAndPrice = showOrderTypeAndPrice
        mOrderMethod = orderMethod
        mOrderType = orderType
        mAccount = account
        mOrder = New PTOrder(Main.ptApplication)
    End Sub

    Private Sub InitializeComponent()
        PTOrderResultGrid = New DataGridView()
        CType(PTOrderResultGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        PTOrderResultGrid.Dock = DockStyle.Fill
        PTOrderResultGrid.Name = "PTOrderResultGrid"
        PTOrderResultGrid.ReadOnly = True
        PTOrderResultGrid.AllowUserToAddRows = False
        PTOrderResultGrid.AllowUserToDeleteRows = False
        PTOrderResultGrid.RowHeadersVisible = False
        PTOrderResultGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        ClientSize = New Size(640, 220)
        Controls.Add(PTOrderResultGrid)
        Name = "PTFormOrderResult"
        CType(PTOrderResultGrid, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle As String
        Get
            Return mStrings.GetValue("title.multiple.order.summary")
        End Get
    End Property

    ''' <summary>
    ''' The column keys double as column names, and the status handler looks up its cells by them.
    ''' The column order must match the order in which OrderCells adds values.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        AddColumn("col.product")
        AddColumn("col.buy.or.sell")
        AddColumn("col.quantity")
        AddColumn("col.option.type")
        AddColumn("col.strike")
        AddColumn("col.expiry")
        If mShowOrderTypeAndPrice Then
            AddColumn("col.order.type")
            AddColumn("col.requested.price")
        End If
        AddColumn("col.order.number")
        AddColumn("col.price")
        AddColumn("col.status")
        ' Each row starts with an empty order number and price and a processing status, which the
        ' status event later overwrites.
        For Each order As IOrder In mOrders
            PTOrderResultGrid.Rows.Add(OrderCells(order))
        Next
    End Sub

    ''' <summary>The orders go out once the window is shown, so their status comes back to its thread.</summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' The order method travels in extraDataParams. Results come back through the
        ' BTLPlaceOrderStatus event, possibly on another thread.
        mOrder.BTLPlaceOrder(mOrders, New PTOrder.extraDataParams(mOrderMethod), True)
    End Sub

    Private Sub AddColumn(key As String)
        PTOrderResultGrid.Columns.Add(key, mStrings.GetValue(key))
    End Sub

    Private Function OrderCells(order As IOrder) As Object()
        Dim cells As New List(Of Object)
        ' Each cast is Nothing when the order does not implement that interface. The steps below
        ' choose their values by which casts succeeded.
        Dim open = TryCast(order, IOrderOpen)
        Dim opt = TryCast(order, IOrderOpenOption)
        Dim close = TryCast(order, IOrderClose)
        Dim multileg = TryCast(order, IOrderOpenOptionMultileg)
        ' The transaction number of the position being closed or cancelled. It is Nothing for open
        ' orders.
        Dim target As String = If(close IsNot Nothing, close.OpenTransactionNumber, TryCast(order, IOrderCancel)?.OpenTransactionNumber)
        ' The lookup runs only for a numeric target: "12345" looks up OpenPosition(12345). An
        ' empty or non-numeric target leaves position as Nothing.
        Dim position As IBTOpenPosition = If(mAccount IsNot Nothing AndAlso IsNumeric(target), mAccount.OpenPosition(CLng(target)), Nothing)
        ' The product is chosen in this order: the open order's symbol, then the multileg's
        ' symbol, then the looked-up position's product, and otherwise "".
        Dim symbol As String = If(open IsNot Nothing, open.Symbol, If(multileg IsNot Nothing, multileg.Symbol, If(position?.Product, "")))
        cells.Add(symbol)
        If open IsNot Nothing Then
            cells.Add(mStrings.GetValue(If(open.BuyIndicator = BridgeTraderBuyIndicator.Buy, "lbl.buy", "lbl.sell")))
            cells.Add(open.Quantity)
        Else
            ' A close or cancel row takes its side from the position, and is blank when the
            ' position was not found. A cancel has no quantity, so close?.Quantity gives Nothing.
            cells.Add(If(position Is Nothing, Nothing, mStrings.GetValue(If(position.isBuy, "lbl.buy", "lbl.sell"))))
            cells.Add(close?.Quantity)
        End If
        If opt IsNot Nothing Then
            cells.Add(mStrings.GetValue(If(opt.OptionType = BridgeTraderOptionType.Put, "lbl.put", "lbl.call")))
            ' The strike is formatted with the precision of this row's symbol.
            cells.Add(Utilities.Format.FormatPrice(opt.Strike, symbol, False))
            cells.Add(opt.ExpireDate.ToShortDateString())
        Else
            ' Three empty cells keep the option type, strike and expiry columns aligned for rows
            ' that are not options.
            cells.Add(Nothing) : cells.Add(Nothing) : cells.Add(Nothing)
        End If
        If mShowOrderTypeAndPrice Then
            If Not String.IsNullOrEmpty(mOrderType) Then
                cells.Add(mOrderType)
            ElseIf open IsNot Nothing Then
                cells.Add(Models.PTPosition.GetOrderTypeTimeInForceLocalizedDisplayText(open.OrderType, open.TimeInForce))
            ElseIf close IsNot Nothing Then
                cells.Add(Models.PTPosition.GetOrderTypeTimeInForceLocalizedDisplayText(close.OrderType, close.TimeInForce))
            Else
                cells.Add(Nothing)
            End If
            ' The requested price comes from the open or the close order, and is shown with the
            ' symbol's precision.
            Dim requested As Double? = If(open IsNot Nothing, open.RequestedPrice, If(close IsNot Nothing, close.RequestedPrice, Nothing))
            cells.Add(If(requested.HasValue, Utilities.Format.FormatPrice(requested.Value, symbol, False), ""))
        End If
        ' These are the order number, settled price and status placeholders, filled by
        ' mOrder_BTLPlaceOrderStatus.
        cells.Add(Nothing)
        cells.Add(Nothing)
        cells.Add(mStrings.GetValue("status.processing.request"))
        Return cells.ToArray()
    End Function

    Private Sub mOrder_BTLPlaceOrderStatus(sender As Object, e As PTOrder.BTLPlaceOrderStatusEventArgs) Handles mOrder.BTLPlaceOrderStatus
        ' Once the form is disposed or has no handle, BeginInvoke cannot be used, so the status is
        ' dropped.
        If IsDisposed OrElse Not IsHandleCreated Then Return
        If InvokeRequired Then
            ' Posts the same arguments back to the UI thread and returns; the posted call does the
            ' actual work.
            BeginInvoke(New EventHandler(Of PTOrder.BTLPlaceOrderStatusEventArgs)(AddressOf mOrder_BTLPlaceOrderStatus), sender, e)
            Return
        End If
        ' Uses the orders the event carries when present, otherwise the form's own batch.
        Dim orders As IOrders = If(e.Orders, mOrders)
        ' Orders and rows are paired by index. Math.Min stops at the shorter list: 3 orders and 2
        ' rows update indices 0 and 1 only.
        For index As Integer = 0 To Math.Min(orders.Count, PTOrderResultGrid.Rows.Count) - 1
            Dim result As IOrderResult = orders(index).ExecutionResult
            Dim row As DataGridViewRow = PTOrderResultGrid.Rows(index)
            If result Is Nothing Then
                ' Without a result, the status shows the event's exception message, or the generic
                ' unknown-result text.
                row.Cells("col.status").Value = If(e.ExceptionMessage, mStrings.GetValue("error.unknown.order.result"))
            Else
                row.Cells("col.order.number").Value = result.TransactionNumber
                ' A price is shown only for a successful order that is not a cancel, formatted
                ' with the precision of the product held in the row.
                If result.Success AndAlso Not TypeOf orders(index) Is IOrderCancel Then row.Cells("col.price").Value = Utilities.Format.FormatPrice(result.SettledPrice, CStr(row.Cells("col.product").Value), False)
                Dim text As String = PTOrder.ResultToString(CType(result.SuccessCode, PTOrder.PTActivitySuccessEnum), mStrings)
                ' Any exception text from the bridge is appended to the localized result after " -
                ' ".
                If Not String.IsNullOrEmpty(result.ExceptionMessage) Then text &= " - " & result.ExceptionMessage
                row.Cells("col.status").Value = text
            End If
        Next
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        mOrder.Dispose()
        MyBase.OnFormClosed(e)
    End Sub
End Class
End Namespace
