' Shows one account's closed and cancelled positions in a grid, filtered by a date mode (all,
' before, on or after) and a picker date. RefreshRows records the picker date as the anchor,
' disables the filter controls and queues GetClosedPositions on the thread pool. That worker asks
' the account for positions around the anchor, then marshals back to the UI thread with Invoke to
' store them in mPositions and call createRows. createRows rebuilds the grid from mPositions,
' filters by date locally, and re-enables the controls in its Finally. The form refetches on each
' account Update event; changing account moves that handler, and closing the form removes it.
Imports System.Windows.Forms
Imports ProTrader.Controls
Imports PresentationControls
Imports ProTrader.Constants
Imports ProTrader.Utilities

Imports ProTrader.workspace
Imports BridgeTraderInterfaces
Imports ProTrader.Config
Imports System.Threading

Imports EvtaTro.ProTrader.Model.Interfaces
Imports ProTrader.Services
Imports ProTrader.Main.Main
Imports ProTrader.Base
Imports Models
Imports Models.Application

Namespace Forms
Public Class PTFormClosedCancelledPositions
    Inherits PTFormAccountsGrid
  ''' <summary>
  ''' Filter modes. The combo lists them as All, On, After, Before (see SetLanguage), so a combo
  ''' index is not the enum value: index 1 is On_, not Before.
  ''' </summary>
  Private Enum dtSelections As Integer
    All = 0
    Before
    On_
    After
  End Enum
  Private mAccountManager As PTAccountSelectorManager
  Private mAccount As IBTAccount
  ''' <summary>
  ''' The current filter mode. It is read on the UI thread and also by GetClosedPositions on a
  ''' worker thread.
  ''' </summary>
  Private mByDateSelection As dtSelections
  ''' <summary>
  ''' The picker value at the last fetch request. DateTimePicker_ValueChanged compares new dates
  ''' against it to choose between local filtering and a refetch.
  ''' </summary>
  Private mClosedPosAnchorDate As Date
  ''' <summary>
  ''' This is replaced on the UI thread once GetClosedPositions has fetched, and read by createRows.
  ''' </summary>
  Private mPositions As ArrayList
  Private mClosedCanceledActivated As Boolean = False

  ''' <summary>
  ''' InitializeComponent must run before DoOnCreate, because DoOnCreate sets up designer controls.
  ''' The account handler is attached last, so account updates trigger refetches from construction
  ''' onward.
  ''' </summary>
  Public Sub New( ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow)

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    ' Create Grid
    DoOnCreate()

    ' Starts with the current user's account. UpdateClosedPositionsGrid may later swap it for the
    ' account chosen in the selector.
    mAccount = Main.ptApplication.bridgeTrader.Accounts.GetAccount(PTUser.currentUser.ID)
    AddHandler mAccount.Update, AddressOf Account_OnUpdate
  End Sub

  Public Overrides Sub OnWorkspaceLoad()
    ' Takes the same path as the Update button, but without forcing a best fit of the columns.
    UpdateClosedPositionsGrid(False)
  End Sub

  Public ReadOnly Property AccountManager() As ProTrader.Utilities.PTAccountSelectorManager
    Get
      Return mAccountManager
    End Get
  End Property

  ''' <summary>
  ''' Lays out the filter row from left to right with 5-pixel gaps. For example, a 50-wide
  ''' LabelByDate at 5 puts ComboBoxDate at 60. The account label gets a double gap. AutoSize is set
  ''' first so that the label widths match their text.
  ''' </summary>
  Private Sub AdjustControlPositions()
    Dim nPadding As Integer = 5
    LabelAcc.AutoSize = True
    LabelByDate.AutoSize = True
    LabelByDate.Left = nPadding
    ComboBoxDate.Left = LabelByDate.Left + LabelByDate.Width + nPadding
    DateTimePicker.Left = ComboBoxDate.Left + ComboBoxDate.Width + nPadding
    LabelAcc.Left = DateTimePicker.Left + DateTimePicker.Width + (nPadding * 2)
    AccountSelector.Left = LabelAcc.Left + LabelAcc.Width + nPadding
    If AccountSelector.Visible Then
      ButtonUpdate.Left = AccountSelector.Left + AccountSelector.Width + nPadding
    Else
      ButtonUpdate.Left = LabelAcc.Left
    End If
  End Sub

  ''' <summary>
  ''' Does nothing when mStrings is Nothing. The column keys are also the field names that
  ''' createRows writes, so the two methods must stay in step.
  ''' </summary>
  Private Sub CreateGridColumns()
    If mStrings Is Nothing Then
      Return
    End If
    With PTClosedPositionsGridView
      .CreateDataColumn("col.order.number", GetType(Integer), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, , False, 0)
      'Check if ClientOrderID is enabled
      If Main.ptApplication.ShowClientOrderID Then
        .CreateDataColumn("col.client.order.id", GetType(String), , DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.Normal, , False, 17)
      End If
      ' The hidden "pos" column keeps the position object for the hover tooltip.
      ' "strike_precision" feeds the strike column's formatting, which names it as its last
      ' argument.
      .CreateDataColumn("pos", GetType(IBTPosition), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, , False)
      .CreateDataColumn("strike_precision", GetType(Object), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, , False)
      .CreateDataColumn("col.account", GetType(String), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, , False, 1)
      .CreateDataColumn("col.order.date", GetType(Date), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.FixedFormatString, False, 2, DevExpress.Utils.FormatType.DateTime, , , , "{0:g}")
      .CreateDataColumn("col.product", GetType(String), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, , False, 3)
      .CreateDataColumn("col.buy.or.sell", GetType(String), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 4)
      .CreateDataColumn("col.expiry", GetType(Date), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ResourceFormatString, False, 5, DevExpress.Utils.FormatType.DateTime, , , , "other.format.option.sheet.date.pattern")
      .CreateDataColumn("col.strike", GetType(Decimal), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.StrikePriceString, False, 6, , , , , "strike_precision")
      .CreateDataColumn("col.type", GetType(String), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 7)
      .CreateDataColumn("col.order.type", GetType(String), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, , False, 8)

      .CreateDataColumn("col.status", GetType(String), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ResourceDisplayString, False, 16)

      .CreateDataColumn("col.quantity", GetType(Integer), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, , False, 9)
      .CreateDataColumn("col.opened", GetType(Decimal), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, , False, 10)
      ' The closed and requested price columns are formatted by product, and name "col.product" as
      ' their source.
      .CreateDataColumn("col.closed", GetType(Decimal), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 11, , , , , "col.product")
      .CreateDataColumn("col.requested.price", GetType(Decimal), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.ProductPriceString, False, 12, , , , , "col.product", "lbl.no.applicable")
      .CreateDataColumn("col.realised.pl", GetType(Decimal), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.NonPriceValueString, False, 13)
      .CreateDataColumn("col.conversion.rate", GetType(Decimal), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, , False, 14)
      .CreateDataColumn("col.fees", GetType(Decimal), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.NonPriceValueString, False, 15)
      .CreateDataColumn("col.currency", GetType(String), , DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, , False, 15)
      .CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)
    End With
  End Sub

  ''' <summary>
  ''' This is called on the UI thread, after a fetch and for local filtering
  ''' and language changes. The Finally re-enables the filter controls on every exit, including the
  ''' early returns.
  ''' </summary>
  Private Sub createRows(ByVal forceBestFit As Boolean)
    ' Any exception escapes to the caller, but the Finally still re-enables the filter controls.
    Try
      Using createBenchmark As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, "createrows")
        Using clearDataBenchmar As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, "cleardata")
          ' The grid is cleared before the Nothing check, so a missing list leaves an empty grid
          ' rather than stale rows.
          PTClosedPositionsGridView.DataClear(False)
        End Using

        ' mPositions is Nothing until the first fetch finishes, for example when the language
        ' changes early.
        If mPositions Is Nothing Then
          Return
        End If
        Dim AddRow As Boolean
        ' Rows are collected here and merged once at the end instead of being added one at a time.
        Dim ClosedCancelledrows As New System.Collections.Generic.List(Of PTGridDEView.bulkMatchUpdateData)
        For Each Position As IBTPosition In mPositions
          Using updateClosedPosBenchmark As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, "closedpos")
            ' The form's closing state is checked for each position, so building stops as soon as
            ' the form starts closing.
            If mClosing Then
              Return
            End If

            Using checktoinclude As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, "checktoinclude")
              AddRow = True

              ' Positions with order number 0 are never shown.
              If Position.OrderNumber = 0 Then
                AddRow = False
              End If

              If AddRow Then
                ' All has no case here, so every remaining position is kept. In After mode a
                ' position is kept only when CompareDates(orderDate, picker) is above 0, so one
                ' that compares equal to the picker date is dropped.
                Select Case mByDateSelection
                  Case dtSelections.After
                    AddRow = (Utilities.Conversion.CompareDates(Position.OrderDate, DateTimePicker.Value) > 0)
                  Case dtSelections.Before
                    AddRow = (Utilities.Conversion.CompareDates(Position.OrderDate, DateTimePicker.Value) < 0)
                  Case dtSelections.On_
                    AddRow = (Utilities.Conversion.CompareDates(Position.OrderDate, DateTimePicker.Value) = 0)
                End Select

              End If


            End Using

            If AddRow Then
              ' nRow carries only the order number and is passed as both the first and third
              ' argument of bulkMatchUpdateData. nDataRow carries every other cell.
              Dim nRow As PTGridRow = New PTGridRow
              Dim nDataRow As PTGridRow = New PTGridRow

              nRow("col.order.number") = CStr(Position.OrderNumber)
              nDataRow("pos") = Position
              'Check if ClientOrderID is enabled
              If Main.ptApplication.ShowClientOrderID Then
                nDataRow("col.client.order.id") = Position.ClientOrderID
              End If

              If Position.isBuy Then
                ' Buy/sell, type and status cells hold resource keys, which their
                ' ResourceDisplayString columns translate for display.
                nDataRow("col.buy.or.sell") = "lbl.order.buy"
              Else
                nDataRow("col.buy.or.sell") = "lbl.order.sell"
              End If
              ' Spot positions get the cash type and no expiry. All others get an expiry, and
              ' options also get a strike and its precision.
              If Position.isSpot Then
                nDataRow("col.type") = "lbl.order.type.cash"
              Else
                nDataRow("col.expiry") = Position.ExpirationDate

                If Position.isOption Then
                  nDataRow("strike_precision") = ApplicationModel.GetStrikeDecimalPlaces(Position.Product, Position.ExpirationDate)
                  nDataRow("col.strike") = Position.Strike

                  ' The cast requires every option position to be a CBTPosition. Otherwise an
                  ' InvalidCastException ends createRows.
                  Dim strategy As OptionStrategies = DirectCast(Position, CBTPosition).Strategy

                  If Position.isPut Then
                    If strategy = OptionStrategies.KnockOutOption Then
                      nDataRow("col.type") = "lbl.order.type.knockoutput"
                    Else
                      nDataRow("col.type") = "lbl.order.type.put"
                    End If
                  Else
                    If strategy = OptionStrategies.KnockOutOption Then
                      nDataRow("col.type") = "lbl.order.type.knockoutcall"
                    Else
                      nDataRow("col.type") = "lbl.order.type.call"
                    End If
                  End If
                Else
                  nDataRow("col.type") = "lbl.order.type.forward"
                End If
              End If
              ' Unlike the other text cells, the order type is stored already translated. This is
              ' why UpdateLanguage has to rebuild the rows.
              If DirectCast(Position, CBTPosition).orderTypeStr.Equals("MGNCALL", StringComparison.InvariantCultureIgnoreCase) Then
                nDataRow("col.order.type") = mStrings.GetValue("lbl.order.margincall")
              Else
                nDataRow("col.order.type") = Utilities.Format.FormatOrderType(Position)
              End If
              If Position.isCancelled Then
                nDataRow("col.status") = "lbl.order.status.cancelled"
              Else
                nDataRow("col.status") = "lbl.order.status.closed"
              End If
              nDataRow("col.account") = Position.AccountNumber
              nDataRow("col.order.date") = Position.OrderDate
              nDataRow("col.product") = Position.Product
              nDataRow("col.quantity") = Position.Quantity
              ' Cancelled positions leave the closed, P&L, fees and conversion rate cells empty.
              If Not Position.isCancelled Then
                Using updatePosValuesBenchmark As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, "posvalues")
                  nDataRow("col.closed") = Position.Filled
                  nDataRow("col.realised.pl") = Position.PnL
                  nDataRow("col.fees") = Position.Fees
                  nDataRow("col.conversion.rate") = Position.CloseExchangeRate
                End Using
              End If

              ' RequestedPrice is nullable, and the cell stays empty when it has no value.
              If Position.RequestedPrice.HasValue Then
                nDataRow("col.requested.price") = Position.RequestedPrice
              End If
              nDataRow("col.currency") = Position.BaseCurrency
              ' A zero open fill is left blank rather than shown as 0.
              If Position.OpenFilled <> 0 Then
                nDataRow("col.opened") = Position.OpenFilled
              End If
              ClosedCancelledrows.Add(New PTGridDEView.bulkMatchUpdateData(nRow, nDataRow, nRow))
            End If
          End Using
        Next
        ' With no matching rows the merge is skipped, and the grid stays cleared.
        If ClosedCancelledrows.Count > 0 Then
          Using mergeDataBenchmark As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, "mergedata")
            PTClosedPositionsGridView.MergeData(ClosedCancelledrows, forceBestFit)
          End Using
        End If
      End Using
    Finally
      ' This also runs on the early returns for Nothing and for closing.
      EnableFilterUpdateControls(True)
    End Try
  End Sub

  Private Sub SetLanguage()
    LabelAcc.Text = mStrings.GetValue("lbl.account")
    ButtonUpdate.Text = mStrings.GetValue("button.update")
    LabelByDate.Text = mStrings.GetValue("lbl.by.date")
    ' Rebuilding the items discards the current selection, so UpdateLanguage saves the index and
    ' restores it.
    PTListItem(Of dtSelections).SetControl(ComboBoxDate, New List(Of PTListItem(Of dtSelections)) From { _
                                              New PTListItem(Of dtSelections)(dtSelections.All, mStrings.GetValue("cbo.open.pos.by.date.all")), _
                                              New PTListItem(Of dtSelections)(dtSelections.On_, mStrings.GetValue("cbo.open.pos.by.date.on")), _
                                              New PTListItem(Of dtSelections)(dtSelections.After, mStrings.GetValue("cbo.open.pos.by.date.after")), _
                                              New PTListItem(Of dtSelections)(dtSelections.Before, mStrings.GetValue("cbo.open.pos.by.date.before"))}, -1)
    ToolTip.SetToolTip(ButtonUpdate, mStrings.GetValue("ttip.button.open.pos.update"))
  End Sub

  Private Sub DoOnCreate()
    ' Sets the mode to On_ before the grid exists. OnLoadCore later selects combo index 1, which
    ' is also On.
    SetDateSelection(dtSelections.On_)
    CreateGridColumns()
    InitializeAccountSelector(AccountSelector, ToolTip)
    mAccountManager = AccountSelector.AccountManager
    ' createRows, GetClosedPositions and the close handler all use this benchmarker.
    m_updateGridBM = ApplicationModel.GetDebugBenchmarker()
  End Sub

  Private Sub PTClosedPositionsGridView_HoverRowCell(ByVal sender As Object, ByVal e As PTGridDEBandedGridViewBase.hoverRowCellArgs) Handles PTClosedPositionsGridView.HoverRowCell
    ' The tooltip is built from the position object in the hidden "pos" field.
    Dim orow As DataRow = DirectCast(sender, PTGridDEBandedGridViewBase).GetDataRow(e.rowHandle)
    If orow IsNot Nothing Then
      Dim pos As IBTPosition = TryCast(orow("pos"), IBTPosition)
      e.tooltipText = Utilities.Format.FormatToolTip(pos)
    End If
  End Sub

  Protected Overrides ReadOnly Property DefaultTitle() As String
    Get
      Return mStrings.GetValue("title.close.cancelled.positions")
    End Get
  End Property

  Protected Overrides Sub OnLoadCore()
    SetLanguage()

    ' The picker cannot go past the server time read at load. All mode pins the picker to this
    ' maximum.
    DateTimePicker.MaxDate = Main.ptApplication.GetServerTime()

    ' The label must follow the selector's visibility before the layout runs, because the layout
    ' reads AccountSelector.Visible.
    LabelAcc.Visible = AccountSelector.Visible
    AdjustControlPositions()
    ' SelectedIndexChanged returns early while mShown is False, so setting the index here does not
    ' fetch by itself.
    ComboBoxDate.SelectedIndex = 1
    MyBase.OnLoadCore()
  End Sub

  Public Overrides Sub UpdateStyle()
    MyBase.UpdateStyle()

    Me.PTClosedPositionsGridView.Style = Main.Main.workspace.styles.grid
  End Sub

  Private Sub PTFormClosedCancelledPositions_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        ' Cleanup runs only when the close has not been cancelled. Removing the handler stops
        ' account updates from queuing fetches for a closing form.
        If e.Cancel = False Then
      Try
        Me.Cursor = Cursors.WaitCursor

        If Not mAccount Is Nothing Then
          RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
        End If

      Catch ex As Exception
        Me.Cursor = Cursors.Default
                mMsgBox.LogErrorMsg(ex)
      Finally
        Me.Cursor = Cursors.Default
                ' Benchmark statistics gathered over the form's life are logged once at close.
                ApplicationModel.LogBenchmarkerStats("PTFormClosedCancelledPositions grid update", m_updateGridBM, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug, True)
                Models.Application.ApplicationModel.Logger.WriteToLog("PTFormClosedCancelledPositions_FormClosing_CleanUpDone", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
            End Try
        End If
    End Sub

  ''' <summary>
  ''' A Before or After date that does not pass the anchor in the filter's direction is filtered
  ''' from memory. Other dates refetch. Example: with Before and an anchor on the 10th, picking the
  ''' 8th calls createRows, while picking the 12th calls RefreshRows. On always refetches.
  ''' </summary>
  Private Sub DateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimePicker.ValueChanged
    Try
      ' The controls stay disabled until createRows reaches its Finally, either directly or after
      ' the fetch.
      EnableFilterUpdateControls(False)
      Me.Cursor = Cursors.WaitCursor
      Dim oDate = DateTimePicker.Value
      Select Case mByDateSelection
        Case dtSelections.Before
          If oDate <= mClosedPosAnchorDate Then
                        Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("Refreshing local closed positions for date selection {0} ({1} <= {2})", mByDateSelection, oDate, mClosedPosAnchorDate), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
            createRows(False)
          Else
                        Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("Retrieving closed positions from server for date selection {0} ({1} !<= {2})", mByDateSelection, oDate, mClosedPosAnchorDate), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
            RefreshRows(False)
          End If
        Case dtSelections.After
          If oDate >= mClosedPosAnchorDate Then
                        Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("Refreshing local closed positions for date selection {0} ({1} >= {2})", mByDateSelection, oDate, mClosedPosAnchorDate), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
            createRows(False)
          Else
                        Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("Retrieving closed positions from server for date selection {0} ({1} !>= {2})", mByDateSelection, oDate, mClosedPosAnchorDate), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
            RefreshRows(False)
          End If
        Case dtSelections.On_
          RefreshRows(False)
      End Select
    Catch ex As Exception
      Me.Cursor = Cursors.Default
      mMsgBox.ErrorMsg(ex)
    Finally
      Me.Cursor = Cursors.Default
    End Try
  End Sub

  Private Sub ComboBoxDate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxDate.SelectedIndexChanged
    If Me.mShown = False Then Return
    ' With no selection the mode becomes All, but nothing is fetched.
    If ComboBoxDate.SelectedIndex < 0 Then
      SetDateSelection(dtSelections.All)
    Else
      Try
        Dim oItem As PTListItem(Of dtSelections) = CType(ComboBoxDate.SelectedItem, PTListItem(Of dtSelections))
        ' The enum comes from the item's value, not from the index, because the combo order
        ' differs from the enum order.
        SetDateSelection(oItem.valueObject)
        RefreshRows(False)
      Catch ex As Exception
        Me.Cursor = Cursors.Default
        mMsgBox.ErrorMsg(ex)
      Finally
        Me.Cursor = Cursors.Default
      End Try
    End If
  End Sub

  ''' <summary>
  ''' All disables the picker and moves it to MaxDate. If the value actually changes, this can raise
  ''' DateTimePicker_ValueChanged.
  ''' </summary>
  Private Sub SetDateSelection(ByVal selection As dtSelections)
    mByDateSelection = selection
    If mByDateSelection = dtSelections.All Then
      DateTimePicker.Enabled = False
      DateTimePicker.Value = DateTimePicker.MaxDate
    Else
      DateTimePicker.Enabled = True
    End If
  End Sub

  Private Sub ButtonUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
    UpdateClosedPositionsGrid(True)
  End Sub

  ''' <summary>
  ''' When the selector is visible and validation fails, the method re-enables the controls and
  ''' returns. A changed account is fetched directly.
  ''' </summary>
  Private Sub UpdateClosedPositionsGrid(ByVal forceBestFit As Boolean)
    Try
      EnableFilterUpdateControls(False)
      Me.Cursor = Cursors.WaitCursor
      Dim newAccount As IBTAccount = Nothing

      If AccountSelector.Visible Then
        If AccountSelector.Validateperson(False) = False Then
          EnableFilterUpdateControls(True)
          Return
        End If
        ' A new account is looked up only when there is no account yet, or when the selector names
        ' a different account number.
        If mAccount Is Nothing OrElse (AccountSelector.Visible AndAlso mAccount.AccountNumber <> mAccountManager.SelectedPerson) Then
          newAccount = Main.ptApplication.bridgeTrader.Accounts.GetAccount(mAccountManager.SelectedPerson)
        End If

      End If


      If Not newAccount Is Nothing Then
        ' The handler moves from the old account to the new one, so only the shown account drives
        ' refreshes.
        If Not mAccount Is Nothing Then
          RemoveHandler mAccount.Update, AddressOf Account_OnUpdate
        End If

        mAccount = newAccount
        AddHandler mAccount.Update, AddressOf Account_OnUpdate

        RefreshRows(forceBestFit)
      Else
        ' For an unchanged account nothing is fetched here. Only Account_OnUpdate, if Reload
        ' raises Update, leads to RefreshRows.
        mAccount.Reload()
      End If
    Catch ex As Exception
      Me.Cursor = Cursors.Default
      EnableFilterUpdateControls(True)
      mMsgBox.ErrorMsg(ex)
    Finally
      Me.Cursor = Cursors.Default
    End Try
  End Sub

  ''' <summary>
  ''' Created in DoOnCreate and logged when the form closes.
  ''' </summary>
  Private m_updateGridBM As IBenchmarker

  ''' <summary>
  ''' Failures are only logged as debug messages, so a failed refresh from an account update shows
  ''' nothing to the user.
  ''' </summary>
  Private Sub Account_OnUpdate(ByVal e As BridgeTraderInterfaces.accountUpdateEventArgs)
    Try
      RefreshRows(False)
    Catch ex As Exception
      mMsgBox.DebugMsg(ex, "PTFormClosedCancelledPositions.AccountUpdate")
    End Try
  End Sub

  Private Sub RefreshRows(ByVal forceBestFit As Boolean)
    ' The handle and closing checks matter because GetClosedPositions ends with Me.Invoke, which
    ' needs a live window handle.
    If (Me.IsHandleCreated AndAlso Not Me.IsDisposed) And Not mClosing Then
      ' The anchor is captured on the calling thread before the work is queued. The worker reads
      ' it through the field.
      mClosedPosAnchorDate = DateTimePicker.Value
      EnableFilterUpdateControls(False)
      ' forceBestFit travels to the worker as the untyped state object.
      ThreadPool.QueueUserWorkItem(AddressOf GetClosedPositions, forceBestFit)
    End If
  End Sub

  Private Sub GetClosedPositions(ByVal state As Object)
    Try
      Dim forceBestFit As Boolean = CBool(state)
      Dim coverageType As BridgeTraderReportCoverages
      ' Maps the mode to a report coverage. All and Before share AllOlderThanDate, and All uses
      ' the anchor pinned at the picker's maximum date.
      Select Case mByDateSelection
        Case dtSelections.All, dtSelections.Before
          coverageType = BridgeTraderReportCoverages.AllOlderThanDate
        Case dtSelections.After
          coverageType = BridgeTraderReportCoverages.AllNewerThanDate
        Case dtSelections.On_
          coverageType = BridgeTraderReportCoverages.SpecificDate
      End Select
      Dim positions As ArrayList
      Using accountClosedPosBenchmark As IBenchmarkingSection = ApplicationModel.CreateBenchmarkingSection(m_updateGridBM, String.Format("closedpositions-{0}-{1}-{2}", mAccount.AccountNumber, coverageType, mClosedPosAnchorDate))
        positions = mAccount.ClosedCancelledPositions(mClosedPosAnchorDate, coverageType)
      End Using
      ' Invoke is synchronous. mPositions is swapped and the rows are rebuilt on the UI thread,
      ' never on this worker.
      Me.Invoke(New MethodInvoker(Sub()
                                    mPositions = positions
                                    createRows(forceBestFit)
                                  End Sub))
    Catch ex As Exception
      ' Errors from the fetch or the marshal are logged without calling createRows, so its Finally
      ' does not run for this attempt.
      mMsgBox.LogErrorMsg("PTFormClosedCancelledPositions.GetClosedPositions", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Triggers at most one grid update per call, when any listed account matches the shown account
  ''' or the selected one.
  ''' </summary>
  Private Sub PTOrder_OnGroupExecuted(ByVal accountNumbers As System.Collections.ArrayList)
    For Each acct As String In accountNumbers
      If acct = mAccount.AccountNumber Or acct = mAccountManager.SelectedPerson Then
        ButtonUpdate_Click(Me, Nothing)
        Exit For
      End If
    Next
  End Sub

  ''' <summary>
  ''' Reports whether the server time falls outside the current filter. For example, in On mode any
  ''' nonzero comparison returns True, and All always returns False. Exceptions are swallowed and
  ''' give False.
  ''' </summary>
  Private Function ServerTimeIsNotInSelectedRange() As Boolean
    Try
      Dim dtServerTime As Date = Main.ptApplication.GetServerTime()

      Select Case mByDateSelection
        Case dtSelections.All
          Return False

        Case dtSelections.After
          Return Utilities.Conversion.CompareDates(dtServerTime, Me.DateTimePicker.Value) < 0

        Case dtSelections.Before
          Return Utilities.Conversion.CompareDates(dtServerTime, Me.DateTimePicker.Value) >= 0

        Case dtSelections.On_
          Return Utilities.Conversion.CompareDates(dtServerTime, Me.DateTimePicker.Value) <> 0

      End Select

    Catch ex As Exception

    End Try

    Return False

  End Function

  Public Overrides Sub UpdateLanguage()
    ' The index is saved because SetLanguage rebuilds the combo items. Restoring it can raise
    ' SelectedIndexChanged, which refetches once the form is shown.
    Dim nItem As Integer = Me.ComboBoxDate.SelectedIndex
    SetLanguage()
    Me.ComboBoxDate.SelectedIndex = nItem
    Try
      ' Rebuilds the rows so that pre-translated cells, such as the order type, pick up the new
      ' language.
      createRows(True)
    Catch ex As Exception
      mMsgBox.LogErrorMsg("PTFormClosedCancelledPositions.UpdateLanguage createRows", ex)
    End Try
    MyBase.UpdateLanguage()
  End Sub

    Private Delegate Sub dlgEnableFilter(ByVal bEnable As Boolean)
    ''' <summary>
    ''' This may be called from a non-UI thread, so the call is marshalled with a
    ''' synchronous Invoke before it touches any control.
    ''' </summary>
    Private Sub EnableFilterUpdateControls(ByVal bEnable As Boolean)
        ' Called from worker and event threads. The synchronous Invoke runs this same method again
        ' on the UI thread.
        If Me.InvokeRequired Then
            Dim d As New dlgEnableFilter(AddressOf EnableFilterUpdateControls)
            Me.Invoke(d, New Object() {bEnable})
        Else
      Me.ComboBoxDate.Enabled = bEnable
      ' The picker stays disabled in All mode even when the controls are enabled.
      Me.DateTimePicker.Enabled = bEnable AndAlso mByDateSelection <> dtSelections.All
      EnableUpdateButton(ButtonUpdate, bEnable)
        End If
  End Sub

  Private Sub CloseDockWindow()
    ' Marks the close as not cancelled before closing the associated dock window, but only when
    ' the Tag holds FormSettings with a dock window.
    If Not Me.Tag Is Nothing Then
      If TypeOf (Me.Tag) Is FormSettings Then
        If Not CType(Me.Tag, FormSettings).AssociatedDockWindow Is Nothing Then
          CType(Me.Tag, FormSettings).IsFormCloseCancelled = False
          CType(Me.Tag, FormSettings).AssociatedDockWindow.Close()
                    Models.Application.ApplicationModel.Logger.WriteToLog(Me.GetType().ToString() & ".CloseDockWindow", EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Debug)
                End If
      End If
    End If
  End Sub

  Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As MelneVioInterfaces.ISymbol) As Boolean
    ' Always returns False, so no symbol price update is routed to this form.
    Return False
  End Function

  ''' <summary>
  ''' Price updates are ignored, because the grid shows only closed and cancelled positions.
  ''' </summary>
  Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As MelneVioInterfaces.ICompanyPrices)
  End Sub

End Class
End Namespace
