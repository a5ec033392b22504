' Shows the application's transactions in a grid and adds rows as new ones arrive. The grid's
' columns are built once in the constructor. On the first timer tick after load, the grid is
' filled from a copy of the transaction list and the form then subscribes to its update event.
' Each row carries a hidden UTC insertion stamp: the grid sorts on it so the newest rows come
' first, and the cell-draw handler uses it to highlight rows added after the initial load. The
' timer then ticks every second to repaint so that each highlight expires after the configured
' period, and closing the form stops the timer and removes the subscription once.
Option Explicit On
Option Infer Off
Imports EvtaTro.Tools.Common
Imports EvtaTro.Tools.Common.UI
Imports EvtaTro.Tools.Common.UI.DevEx
Imports ProTrader.Base
Imports ProTrader.Base.Application
Imports ProTrader.Controls
Imports ProTrader.Converter
Imports ProTrader.Main
Imports Models
Imports ProTrader.workspace
Imports Models.Application
Namespace Forms
Partial Public Class PTFormTransListing

    ''' <summary>
    ''' Each column is keyed by a resource name, and UpdateRow writes cells under the same keys, so
    ''' renaming a key here means renaming it there too.
    ''' </summary>
    Private Sub CreateGridColumns()
        ' Without the string table no columns exist at all, so any later row write would target
        ' keys the grid does not have.
        If mStrings Is Nothing Then Exit Sub

        ' Hidden UTC insertion stamp filled by UpdateRow. The sort at the end of this method and
        ' the highlight test in PtGridView_CustomDrawCell both depend on it.
        PtGridView.CreateDataColumn("col.row.timestamp", GetType(Date), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None)

        PtGridView.CreateDataColumn("col.date", GetType(Date), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.DateFormatWithShortDate, False, 5, DevExpress.Utils.FormatType.None)
        PtGridView.CreateDataColumn("col.product", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 6, DevExpress.Utils.FormatType.None)
        PtGridView.CreateDataColumn("col.quantity", GetType(System.Double), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 10, DevExpress.Utils.FormatType.None)
        PtGridView.CreateDataColumn("col.buy.or.sell", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 8, DevExpress.Utils.FormatType.None)
        ' The trailing "col.product" argument ties this price formatting to another column of the
        ' same row, the way the strike column below is tied to "strike_precision".
        PtGridView.CreateDataColumn("col.filled", GetType(System.Double), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 15, DevExpress.Utils.FormatType.None, , , , "col.product")
        PtGridView.CreateDataColumn("col.fx.opt", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 9, DevExpress.Utils.FormatType.None)
        PtGridView.CreateDataColumn("col.order.type", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 11, DevExpress.Utils.FormatType.None)

        ' UpdateRow fills the position type, but the column is created as NotShownInGrid.
        PtGridView.CreateDataColumn("col.position.type", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None)

        PtGridView.CreateDataColumn("col.type", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 13, DevExpress.Utils.FormatType.None)
        PtGridView.CreateDataColumn("col.status", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 17, DevExpress.Utils.FormatType.None)

        PtGridView.CreateDataColumn("col.order", GetType(System.Double), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 0, DevExpress.Utils.FormatType.None)

        ' Broker and clerk receive the extra "lbl.no.applicable" argument, and UpdateRow leaves
        ' these cells unset when the item marks the value as not applicable.
        PtGridView.CreateDataColumn("col.broker", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 1, DevExpress.Utils.FormatType.None, , , , , "lbl.no.applicable")

        PtGridView.CreateDataColumn("col.clerk", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 2, DevExpress.Utils.FormatType.None, , , , , "lbl.no.applicable")

        PtGridView.CreateDataColumn("col.customer.number", GetType(System.Double), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 3, DevExpress.Utils.FormatType.None)
        PtGridView.CreateDataColumn("col.customer.name", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 4, DevExpress.Utils.FormatType.None)

        ' Expiry is formatted through a date pattern taken from the resource strings.
        PtGridView.CreateDataColumn("col.expiry", GetType(System.DateTime), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.ResourceFormatString, False, 7, DevExpress.Utils.FormatType.DateTime, , , , "other.format.option.sheet.date.pattern.hhmm")
        PtGridView.CreateDataColumn("col.sl.price", GetType(System.Double), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 12, DevExpress.Utils.FormatType.None, , , , "col.product")

        ' Holds a per-row decimal count computed in UpdateRow from the product and expiry, so
        ' strikes of different products can show different precision.
        PtGridView.CreateDataColumn("strike_precision", GetType(System.Object), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None)
        ' Names "strike_precision" as its format source, so both columns must exist before any row
        ' is added.
        PtGridView.CreateDataColumn("col.strike", GetType(System.Double), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.StrikePriceString, False, 14, DevExpress.Utils.FormatType.None, , , , "strike_precision")

        PtGridView.CreateDataColumn("col.settled", GetType(System.DateTime), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 16, DevExpress.Utils.FormatType.None)
        PtGridView.CreateDataColumn("col.commission", GetType(System.Double), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.NonPriceValueString, False, 18, DevExpress.Utils.FormatType.None)
        PtGridView.CreateDataColumn("label.comment.titlecase", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 22, DevExpress.Utils.FormatType.None)

        'checks for LP info
        If Main.ptApplication.bridgeTrader.IsDealer Then
            ' The LP columns exist only for dealers, and UpdateRow tests the same IsDealer flag
            ' before writing them; the two checks must stay in step.
            PtGridView.CreateDataColumn("lbl.lp.uppercase", GetType(System.String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 19, DevExpress.Utils.FormatType.None)
            PtGridView.CreateDataColumn("lbl.lp.filled.titlecase", GetType(System.Double), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 20, DevExpress.Utils.FormatType.None)
            PtGridView.CreateDataColumn("lbl.lp.order.id.titlecase", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, 21, DevExpress.Utils.FormatType.None)
        End If


        ' Layout is built after all columns are defined, then rows are sorted newest first by the
        ' hidden stamp, and the stamp's band is hidden.
        PtGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.Wrap)
        PtGridView.SetSort("col.row.timestamp", DevExpress.Data.ColumnSortOrder.Descending)
        PtGridView.BandCollection("col.row.timestamp").Visible = False
    End Sub

    ''' <summary>
    ''' Assigned in UpdateStyle and read by the update, tick and draw handlers; an exception from an
    ''' unset style inside those handlers is caught and logged.
    ''' </summary>
    Private mNewTransStyle As PTNewTransactionStyle
    ''' <summary>
    ''' Cached highlight font shared by every highlighted cell, and disposed before it is replaced.
    ''' </summary>
    Private mNewTransFont As Font
    Private mWaveFile As New PTWaveFile
    ''' <summary>
    ''' Set right after the initial load; only rows stamped later than this are candidates for the
    ''' "new" highlight.
    ''' </summary>
    Private mMinimumDateAdded As DateTime

    ''' <summary>
    ''' Makes the FormClosing cleanup run once even if the event fires again.
    ''' </summary>
    Protected mClosedForm As Boolean = False


    ''' <summary>
    ''' Skipped while closing. Otherwise it reapplies the grid style and refreshes the
    ''' new-transaction style along with its sound file.
    ''' </summary>
    Public Overrides Sub UpdateStyle()
        If Not mClosing Then
            Try
                MyBase.UpdateStyle()
                PtGridView.Style = Main.workspace.styles.grid
                mNewTransStyle = Main.workspace.styles.newTransaction
                mWaveFile.fileName = mNewTransStyle.audioFile
            Catch ex As Exception
                mMsgBox.DebugMsg(ex, "UpdateStyle")
            End Try


        End If

    End Sub

    ''' <summary>
    ''' Update a single Row 
    ''' </summary>
    ''' <param name="item"></param>
    ''' <remarks></remarks>
    Private Sub UpdateRow(ByRef item As PTTransListingItem)


        ' Only the cells assigned below get values; a branch that matches nothing simply leaves
        ' that cell empty.
        Dim row As New PTGridRow
        ' The UTC stamp is taken at insertion, not from the transaction. Rows added by the initial
        ' load are stamped before mMinimumDateAdded is set, so they are never highlighted.
        row("col.row.timestamp") = DateTime.UtcNow()

        row("col.date") = item.transDate


        row("col.product") = item.currency
        row("col.quantity") = item.quantity.ToString


        If item.isBuy Then
            ' Resource keys are stored rather than text; the ResourceDisplayString format on these
            ' columns turns them into display text.
            row("col.buy.or.sell") = "lbl.order.buy"
        Else
            row("col.buy.or.sell") = "lbl.order.sell"
        End If


        ' The tests run in order: call, cash, forward, put. The knockout variant exists only for
        ' calls and puts, and an item with none of these flags gets no option label.
        If item.isCall Then

            If item.isKnockoutOption Then
                row("col.fx.opt") = "lbl.order.type.knockoutcall"
            Else
                row("col.fx.opt") = "lbl.order.type.call"
            End If

        ElseIf item.isCash Then
            row("col.fx.opt") = "lbl.order.type.cash"

        ElseIf item.isForward Then
            row("col.fx.opt") = "lbl.order.type.forward"

        ElseIf item.isPut Then

            If item.isKnockoutOption Then
                row("col.fx.opt") = "lbl.order.type.knockoutput"
            Else
                row("col.fx.opt") = "lbl.order.type.put"
            End If
        End If

        row("col.order.type") = PTPosition.GetOrderTypeTimeInForceLocalizedDisplayText(item.orderTypeStr)

        row("col.position.type") = Models.PTPosition.GetPositionTypeLocalizedDisplayText(item.PositionType)

        ' Types other than open and closed leave the cell blank.
        Select Case item.type
            Case PTTransListingItem.PTType.open
                row("col.type") = "lbl.open"
            Case PTTransListingItem.PTType.closed
                row("col.type") = "lbl.closed"
        End Select

        row("col.order") = item.orderNumber.ToString

        If Not PTTransListingItem.ValueIsNotApplicable(item.broker) Then
            row("col.broker") = item.broker
        End If

        If Not PTTransListingItem.ValueIsNotApplicable(item.clerk) Then
            row("col.clerk") = item.clerk
        End If


        row("col.customer.number") = item.customerNo.ToString
        row("col.customer.name") = item.customerName

        ' Applicability is judged from the string form, but the date value is what gets stored.
        If Not PTTransListingItem.ValueIsNotApplicable(item.expiryStr) Then
            row("col.expiry") = item.expiry
        End If


        row("col.sl.price") = item.requestedPrice
        ' Computed for every row, including cash and forward rows whose strike stays empty.
        row("strike_precision") = ApplicationModel.GetStrikeDecimalPlaces(item.Currency, item.expiry)

        ' Cash and forward items have no strike, so the cell stays blank for them.
        If Not (item.isCash Or item.isForward) Then
            row("col.strike") = item.strike
        End If


        ' Any activity_success other than 1 is converted to a result message for the comment
        ' column; a value of 1 leaves the comment empty.
        If item.activity_success <> 1 Then
            row("label.comment.titlecase") = PTOrder.ResultToString(CType(item.activity_success, PTOrder.PTActivitySuccessEnum), mStrings)
        End If


        ' A fill price is shown only when processedInd is 2 and activity_success is 1 together;
        ' otherwise the filled cell stays empty.
        If item.processedInd = 2 And item.activity_success = 1 Then

            row("col.filled") = item.filled
        End If


        If Not PTTransListingItem.ValueIsNotApplicable(item.settledDateStr) Then
            row("col.settled") = item.settledDate
        End If

        ' Indicators other than the three listed leave the status blank.
        Select Case item.processIndicator

            Case PTTransListingItem.PTPRocessedIndicator.cancelled
                row("col.status") = "lbl.cancelled"


            Case PTTransListingItem.PTPRocessedIndicator.pending
                row("col.status") = "lbl.pending"

            Case PTTransListingItem.PTPRocessedIndicator.processed
                row("col.status") = "lbl.processed"

        End Select

        row("col.commission") = item.commission


        ' Same dealer test as in CreateGridColumns, so these keys exist only when the columns were
        ' created.
        If Main.ptApplication.bridgeTrader.IsDealer Then

            With item.LPInfo
                If Not String.IsNullOrEmpty(.LPName) Then
                    row("lbl.lp.uppercase") = .LPName
                    Dim lp_filled As String = String.Empty
                    ' A NaN or infinite LP fill becomes an empty string instead of formatted text;
                    ' a finite value such as 1.25 goes through Format.
                    If Not Double.IsNaN(.LPFilled) AndAlso Not Double.IsInfinity(.LPFilled) Then
                        lp_filled = Format(.LPFilled)
                    End If
                    row("lbl.lp.filled.titlecase") = lp_filled
                    row("lbl.lp.order.id.titlecase") = .LPOrderID
                End If
            End With

        End If

        PtGridView.AddData(row, False)

    End Sub

    ''' <summary>
    ''' Initially Updates the Grid with all the Transactions submitted 
    ''' </summary>
    ''' <remarks> Called only on Initialization</remarks>
    Private Sub InitializeTheGrid()

        ' Any exception is only logged. If it happens mid-loop, mMinimumDateAdded keeps its
        ' default minimum, and every row added later passes the "newer than" test in the draw
        ' handler.
        Try

            If Main.ptApplication.transactionListing.TransactionListCopy IsNot Nothing Then
                Dim list As ArrayList = Main.ptApplication.transactionListing.TransactionListCopy
                For Each item As PTTransListingItem In list
                    UpdateRow(item)
                Next 'item
            End If

            ' Set after the loop, so every row from the initial copy is older than this mark.
            mMinimumDateAdded = DateTime.UtcNow

        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "InitializeTheGrid")
        End Try
    End Sub

    ''' <summary>
    ''' The event can still arrive after the window has been disposed or before its handle exists;
    ''' such calls are dropped.
    ''' </summary>
    Private Sub TransactionListing_OnUpdate(ByRef transactions As List(Of PTTransListingItem))
        If Not IsHandleCreated OrElse IsDisposed Then
            Return
        End If

        TransactionListingUpdate(transactions)

    End Sub

    ''' <summary>
    ''' Update the list with new transactions 
    ''' </summary>
    ''' <param name="transactions"></param>
    ''' <remarks></remarks>
    Private Sub TransactionListingUpdate(ByRef transactions As List(Of PTTransListingItem))

        ' Updates that arrive during closing are ignored.
        If mClosing Then Exit Sub

        Try

            ' Each transaction in the batch becomes one new row; rows are added, never updated in
            ' place.
            For i As Integer = 0 To transactions.Count - 1
                Dim item As PTTransListingItem = transactions.Item(i)
                UpdateRow(item)

            Next

            'play sound ( new items arrived )
            If mNewTransStyle.playAudio Then
                ' The sound plays once per batch, even when the batch is empty, and only if the
                ' style enables audio.
                mWaveFile.Play()
            End If

        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "TransactionListingUpdate")
        End Try

    End Sub

#Region "inherited"

    ''' <summary>
    ''' Columns can be created only after InitializeComponent, because that is where PtGridView is
    ''' created.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.new(LoadedByWorkspace, dockableWindow)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        CreateGridColumns()
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            ' Title text is looked up in the string table.
            Return mStrings.GetValue("title.deal.feed")
        End Get
    End Property

    Protected Enum PTTransactionUpdateEvents
        Timer
        TransactionUpdate
        UpdateLanguage
        UpdateStyle
    End Enum


    ''' <summary>
    ''' Loading only arms the timer. A 1 ms interval makes the first Timer_Tick run almost
    ''' immediately, and that tick does the real initialization.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()

        'shows a wait cursor
        Me.Cursor = Cursors.WaitCursor

        'no delay and wait for initialization
        Timer.Interval = 1

        'starts the timer
        Timer.Enabled = True

    End Sub


    ''' <summary>
    ''' Returns at once when another handler has cancelled the close or cleanup has already run.
    ''' </summary>
    Private Sub PTFormTransListing_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        If e.Cancel = True OrElse mClosedForm Then
            'form can't be closed or has already been closed, do nothing
            Return
        End If
        Try
            Timer.Enabled = False
            RemoveHandler Main.ptApplication.transactionListing.OnUpdate, AddressOf Me.TransactionListing_OnUpdate
        Catch ex As Exception
            mMsgBox.LogErrorMsg(ex)
        Finally
            ' Set in Finally so that cleanup counts as done even if unsubscribing failed.
            mClosedForm = True
            ApplicationModel.Logger.WriteToLog("PTFormTransListing_FormClosing_CleanUpDone", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info)
        End Try

    End Sub

    ''' <summary>
    ''' The first tick initializes; every later tick only repaints.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick

        If mClosing Then Exit Sub
        ' A Static local in an instance method persists per form instance across ticks, so
        ' initialization runs exactly once.
        Static mInitialized As Boolean = False

        Try

            If Not mInitialized Then

                mInitialized = True

                InitializeTheGrid()

                ' After initialization the timer slows to once per second, which is all the
                ' highlight expiry needs.
                Timer.Interval = 1000

                ' In case of the trans listing window, this part has to be called after the creation of the grid
                AddHandler Main.ptApplication.transactionListing.OnUpdate, AddressOf TransactionListing_OnUpdate

            End If

            'refreshes the grid when there ara transactions that can still be displayed
            'as "new"
            If mNewTransStyle.displayPeriodInSec > 0 Then
                ' Forces a repaint so PtGridView_CustomDrawCell re-evaluates each row's age. With
                ' a 5-second period, a row added at T is drawn highlighted until a repaint after
                ' T+5 draws it normally.
                PtGridView.LayoutChanged()

            End If

        Catch ex As Exception
            mMsgBox.DebugMsg(ex, "Timer_Tick")
        End Try

    End Sub

    ''' <summary>
    ''' Only acts when Tag holds FormSettings with an associated dock window. It clears the
    ''' cancelled flag before closing that window and then logs the action.
    ''' </summary>
    Private Sub CloseDockWindow()
        If Tag IsNot Nothing _
           AndAlso TypeOf Tag Is FormSettings _
           AndAlso CType(Me.Tag, FormSettings).AssociatedDockWindow IsNot Nothing Then

            CType(Me.Tag, FormSettings).IsFormCloseCancelled = False
            CType(Me.Tag, FormSettings).AssociatedDockWindow.Close()
            ApplicationModel.Logger.WriteToLog(Me.GetType().ToString() & ".CloseDockWindow", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info)
        End If

    End Sub

    ''' <summary>
    ''' Holds the local time of construction together with a row id.
    ''' </summary>
    Private Class PTNewTrans
        Public arrived As DateTime
        Public rowId As Integer

        Public Sub New(ByVal id As Integer)
            arrived = Now
            rowId = id
        End Sub

        Public Function SecondElpased() As Long
            ' Whole seconds between arrived and the current local time.
            Return DateDiff(DateInterval.Second, arrived, Now)
        End Function
    End Class


#End Region

    Private Sub PtGridView_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles PtGridView.CustomDrawCell
        ' Row handles equal to Int32.MinValue carry no data row, so drawing is left to the grid.
        If e.RowHandle = Int32.MinValue Then
            Return
        End If

        ' Rows from the initial load fail this test because their stamps are older than
        ' mMinimumDateAdded.
        If CType(PtGridView.GetDataRow(e.RowHandle)("col.row.timestamp"), DateTime) > mMinimumDateAdded Then
            ' Highlight lasts while the row's age is below the period. With a period of 10, a row
            ' stamped 4 seconds ago is highlighted and one stamped 12 seconds ago is drawn
            ' normally.
            If DateTime.UtcNow.Subtract(CType(PtGridView.GetDataRow(e.RowHandle)("col.row.timestamp"), DateTime)).TotalSeconds < mNewTransStyle.displayPeriodInSec Then
                e.Appearance.ForeColor = mNewTransStyle.fontForeColor.ToColor
                Dim newStyle As FontStyle = mNewTransStyle.GetFontStyle
                ' The font is rebuilt only when the style or the cell's base font changes, so
                ' drawing does not create a new font per cell; the old font is disposed first.
                If mNewTransFont Is Nothing OrElse mNewTransFont.Style <> newStyle _
                   OrElse mNewTransFont.Name <> e.Appearance.Font.Name _
                   OrElse mNewTransFont.Size <> e.Appearance.Font.Size _
                   OrElse mNewTransFont.Unit <> e.Appearance.Font.Unit Then
                    If mNewTransFont IsNot Nothing Then mNewTransFont.Dispose()
                    mNewTransFont = New Font(e.Appearance.Font, newStyle)
                End If
                e.Appearance.Font = mNewTransFont
            End If
        End If
    End Sub

End Class
End Namespace
