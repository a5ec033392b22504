' Shows a ticket that places one order across every account of a group, with one grid row per
' account built from the account balances and a size cell per row. InitializeTheRows rebuilds the
' rows through UpdateRow and MergeData, and user-typed sizes are kept across rebuilds by
' snapshotting them into mSaveSize first. Buy and Sell turn each row with a positive size into an
' order input, and UpdateGroupOrderGrid stores each result as a per-account status that the next
' rebuild writes into the status column. mDontUpdate blocks rebuilds while a rebuild or an order
' is running. ProcessGroupOrder_hlpr takes the click flag and monitor, and ResetFormUI must
' release them.
Imports DevExpress.XtraEditors
Imports BridgeTraderInterfaces
Imports EvtaTro.Tools.Common.UI.DevEx
Imports ProTrader.Main
Imports ProTrader.Base
Imports ProTrader.Controls

Namespace Forms
Public Class PTFormGroupOrder
    Inherits PTFormOrder

    ''' <summary>
    ''' Holds the status text of one account from the last order results; rows are matched to it by
    ''' accountNumber, which stays 0 when the result carried no numeric account.
    ''' </summary>
    Public Class PTGroupOrderStatus
        Public accountNumber As Long
        Public status As String
    End Class

    ''' <summary>
    ''' Sum of all row sizes, recomputed by UpdateMinAndTotalSize; in ADD_TO_ORDER or PARTIAL it is
    ''' copied into the master size box.
    ''' </summary>
    Protected mTotalSize As Double
    ''' <summary>
    ''' Snapshot of account number and size per row, refilled by SaveSizeValues before rows are
    ''' rebuilt so typed sizes can be restored by UpdateRow and ReloadSavedSizes.
    ''' </summary>
    Private mSaveSize As New ArrayList
    ''' <summary>
    ''' Group number taken from mOpenPosition, used to re-resolve the group position when
    ''' mOpenPosition is Nothing and to find each account's share of the group.
    ''' </summary>
    Private mGroupOrderNumber As Long
    ''' <summary>
    ''' Makes the Activated handler build the rows only on the first activation.
    ''' </summary>
    Private mFormActivated As Boolean = False
    ''' <summary>
    ''' Reentrancy guard: set while InitializeTheRows runs and while an order is in flight, so
    ''' account updates, AccountInfoUpdate and nested rebuilds are skipped.
    ''' </summary>
    Private mDontUpdate As Boolean = False

    Public Sub New(LoadedByWorkspace As Boolean, dockableWindow As Boolean)

        MyBase.New(LoadedByWorkspace, dockableWindow)

        ' Buy/Sell stay off until InitializeTheRows has loaded rows and sets mEnableBuySellButtons
        ' back to True.
        mIsGroupOrderForm = True

        mEnableBuySellButtons = False

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Attached after InitializeComponent because the control exists only from then on;
        ' changing the master size spreads it to every row.
        AddHandler Me.NumericUpDownSize.ValueChanged, AddressOf NumericUpDownSize_ValueChanged

        ' Add any initialization after the InitializeComponent() call.
        If Not Me.DesignMode Then

            ' Controls start disabled and are enabled by the first successful InitializeTheRows.
            mDefaultPerson = PTUser.currentUser.officeNumber
            CreateGridColumns()

            EnableControls(False)

        End If
    End Sub

    ''' <summary>
    ''' Each selection handler lets the base update its state first, then snapshots sizes before the
    ''' rebuild, so per-account sizes survive a product or option type change.
    ''' </summary>
    Protected Overrides Sub cboProduct_SelectedIndexChanged(sender As Object, e As EventArgs)
        MyBase.cboProduct_SelectedIndexChanged(sender, e)
        SaveSizeValues()
        InitializeTheRows(Nothing)
    End Sub

    Protected Overrides Sub RadioButtonCash_Click(sender As Object, e As EventArgs)
        MyBase.RadioButtonCash_Click(sender, e)
        SaveSizeValues()
        InitializeTheRows(Nothing)
    End Sub

    Protected Overrides Sub RadioButtonPut_Click(sender As Object, e As EventArgs)
        MyBase.RadioButtonPut_Click(sender, e)
        SaveSizeValues()
        InitializeTheRows(Nothing)
    End Sub

    Protected Overrides Sub RadioButtonCall_Click(sender As Object, e As EventArgs)
        MyBase.RadioButtonCall_Click(sender, e)
        SaveSizeValues()
        InitializeTheRows(Nothing)
    End Sub

    ''' <summary>
    ''' Snapshots every current row, zero sizes included, so ReloadSavedSizes restores a zero as
    ''' zero rather than using the default.
    ''' </summary>
    Protected Overrides Sub SaveSizeValues()

        mSaveSize.Clear()

        For i = 0 To PtGridView.DataRowCount - 1
            Dim tmpSaveSize As New saveSize
            tmpSaveSize.acctNum = CLng(PtGridView.GetRowCellValue(i, "col.account"))
            tmpSaveSize.orderSize = CLng(PtGridView.GetRowCellValue(i, "col.size"))
            mSaveSize.Add(tmpSaveSize)
            tmpSaveSize = New saveSize
        Next

    End Sub

    ''' <summary>
    ''' A value type, so each Add stores its own copy and later reuse of the local variable does not
    ''' change stored entries.
    ''' </summary>
    Public Structure saveSize
        Public acctNum As Long
        Public orderSize As Long
    End Structure

    ''' <summary>
    ''' Builds one order input per row whose size is above 0; zero rows are skipped, so rows sized
    ''' 5, 0 and 2 give two inputs. The order number comes from the open position named by the
    ''' hidden position_number when bUsePositionNumber is set, else from the hidden col.order.number
    ''' when it is non-empty, else 0. Any exception during that lookup also yields 0. Every input
    ''' gets the same price, rounded for the symbol.
    ''' </summary>
    Protected Overrides Function GetOrderInputs(bUsePositionNumber As Boolean, dblRequestedPrice As Double, strSymbol As String) As List(Of PTOrder.orderInputs)

        Dim oInputs As New List(Of PTOrder.orderInputs)

        For i As Integer = 0 To PtGridView.DataRowCount - 1
            Dim lngAmount As Long = CLng(PtGridView.GetRowCellValue(i, "col.size"))
            If (lngAmount > 0) Then
                Dim oInput As New PTOrder.orderInputs
                oInput.person_number = CLng(PtGridView.GetRowCellValue(i, "col.account"))
                Try
                    If (bUsePositionNumber) Then

                        Dim theOpenPosition As IBTOpenPosition = mAccount.OpenPositionByPositionNumber(CLng(PtGridView.GetRowCellValue(i, "position_number")))
                        If (theOpenPosition IsNot Nothing) Then
                            oInput.order_number = theOpenPosition.OrderNumber
                        End If
                    ElseIf (PtGridView.GetRowCellValue(i, "col.order.number").ToString.Length > 0) Then
                        oInput.order_number = CLng(PtGridView.GetRowCellValue(i, "col.order.number"))
                    Else
                        oInput.order_number = 0
                    End If
                Catch ex As Exception
                    oInput.order_number = 0
                End Try
                oInput.requested_price = Utilities.Format.RoundPrice(dblRequestedPrice, strSymbol)
                oInput.symbol = strSymbol
                oInput.qty = lngAmount

                oInputs.Add(oInput)
            End If

        Next

        Return oInputs

    End Function

    Protected Overrides Sub SetTitleStrings()

        mChangeTitle = mStrings.GetValue("title.change.group.order")
        mCloseTitle = mStrings.GetValue("title.close.group.order")
        mCreateTitle_ = mStrings.GetValue("title.create.group.order._")
        mCreateTitle = mStrings.GetValue("title.create.group.order")

    End Sub

    ''' <summary>
    ''' Checks each row against the application quantity limit, not the total: with a limit of 100,
    ''' rows of 60 and 60 pass.
    ''' </summary>
    Protected Overrides Function ValidateGroupOrderQty() As Boolean

        For i = 0 To PtGridView.DataRowCount - 1
            If CLng(PtGridView.GetRowCellValue(i, "col.size")) > Main.Main.ptApplication.QuantityLimit Then
                Return False
            End If
        Next
        Return True

    End Function

    Private mGroupOrderStatus As New ArrayList
    Private grpStatus As PTGroupOrderStatus

    ''' <summary>
    ''' Clears the status column, then maps each order result to a status string and account number
    ''' in mGroupOrderStatus and rebuilds the rows so the statuses appear. Returns True only when
    ''' every result had SuccessCode 1: three results with two successes give colAccum 2 and False.
    ''' An empty result list returns True.
    ''' </summary>
    Protected Overrides Function UpdateGroupOrderGrid(ByRef objOrder As PTOrder, buyOrSell As BridgeTraderBuyIndicator) As Boolean

        Dim strStat As String
        Dim colAccum As Integer = 0

        Dim row As New PTGridRow
        row("col.status") = ""

        PtGridView.ClearColumnData(row)

        mGroupOrderStatus.Clear()
        Dim strAcctNumber As String

        For Each ord As IOrderResult In objOrder.mOrderResults

            strAcctNumber = ""

            If ord IsNot Nothing Then

                ' SuccessCode 1 counts as success; a cancelled result shows the cancelled label
                ' instead of the order number.
                If (ord.SuccessCode = 1) Then
                    colAccum += 1

                    ' If cancel order do not put order number in cell so we don't display it
                    If ord.ProcessIndicator = BridgeTraderProcessIndicator.CANCELLED Then
                        strStat = mStrings.GetValue("lbl.cancelled")
                    Else
                        strStat = mStrings.GetValue("lbl.order.number") & ": " & ord.TransactionNumber
                    End If

                ElseIf ord.SuccessCode = PTOrder.PTActivitySuccessEnum.ErrorTradingIsDisabled Then
                    strStat = mStrings.GetValue("error.trading.is.disabled")
                ElseIf (ord.SuccessCode = PTOrder.PTActivitySuccessEnum.LimitInvalidBothBuyAndSell And (mOrderType <> BridgeTraderOrderType.MARKET)) Then
                    strStat = mStrings.GetValue("error.invalid.stop.limit.price")
                ElseIf ord.ProcessIndicator = BridgeTraderProcessIndicator.FILLED Then
                    strStat = mStrings.GetValue("error.cannot.cancel.pending.already.filled")
                ElseIf ord.ProcessIndicator = BridgeTraderProcessIndicator.UNMATCHED_CASH Then
                    strStat = mStrings.GetValue("error.cannot.place.unmatched.cash.transaction")
                ElseIf (mOpenPosition IsNot Nothing) AndAlso (mOrderType = BridgeTraderOrderType.STOP) AndAlso (mOpenPosition.Quantity > mOpenPosition.StopQuantityAvailable) AndAlso (mOpenPosition.Filled > 0) Then
                    strStat = mStrings.GetValue("error.invalid.stop.qty.close")
                ElseIf (mOpenPosition IsNot Nothing) AndAlso (mOrderType = BridgeTraderOrderType.LIMIT) AndAlso (mOpenPosition.Quantity > mOpenPosition.LimitQuantityAvailable) AndAlso (mOpenPosition.Filled > 0) Then
                    strStat = mStrings.GetValue("error.invalid.limit.qty.close")
                Else
                    strStat = PTOrder.ResultToString(CType(ord.SuccessCode, PTOrder.PTActivitySuccessEnum), mStrings)
                End If

                ' For this code the account comes from PersonNumber when positive, else from the
                ' open position found by TransactionNumber; if neither holds, it stays empty and
                ' the status keeps account 0.
                If (ord.SuccessCode = PTOrder.PTActivitySuccessEnum.MaxAccountsForAccountGroupHit) Then
                    If CLng(ord.PersonNumber) > 0 Then
                        strAcctNumber = ord.PersonNumber
                    ElseIf CLng(ord.TransactionNumber) > 0 Then
                        strAcctNumber = mAccount.OpenPosition(CLng(ord.TransactionNumber)).AccountNumber
                    End If
                Else
                    strAcctNumber = ord.PersonNumber
                End If
            Else
                ' A missing result still adds a status entry, so the result count and
                ' mGroupOrderStatus stay in step.
                strStat = mStrings.GetValue("error.unknown.order.result")
            End If

            grpStatus = New PTGroupOrderStatus()
            grpStatus.status = strStat
            If (IsNumeric(strAcctNumber)) Then
                grpStatus.accountNumber = CLng(strAcctNumber)
            End If
            mGroupOrderStatus.Add(grpStatus)

        Next

        ' Sets mBlnUpdateSize so UpdateRow recomputes sizes during the rebuild that follows.
        mEnableBuySellButtons = True
        mBlnUpdateSize = True
        InitializeTheRows(Nothing)

        Return (objOrder.mOrderResults.Count = colAccum)

    End Function

    ''' <summary>
    ''' Master size times the account's Multiplier, or times 1 when the account is not in
    ''' mAccountList: size 3 with multiplier 10 gives 30.
    ''' </summary>
    Private Function GetLotSizeForAccount(acct As Integer) As Integer

        Dim lotSize As Integer = 1

        If (mAccountList.ContainsKey(acct)) Then
            lotSize = mAccountList(acct).Multiplier
        End If

        Return CInt((NumericUpDownSize.Value * lotSize))

    End Function

    ''' <summary>
    ''' Column names are the keys used by every GetRowCellValue call in this class. col.order.number
    ''' and position_number are hidden and link each row to its share of the group position. The
    ''' footer counts accounts and sums the buy, sell and size columns. col.size uses a spin editor
    ''' whose bounds come from PtGridView_SpinEditCellClicked.
    ''' </summary>
    Private Sub CreateGridColumns()

        PtGridView.RemoveAllDataColumns()

        PtGridView.CreateDataColumn("col.order.number", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, PTGridColumnType.NotShownInGrid, PTGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("col.account", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, PTGridColumnType.Normal, PTGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Count, "col.account", "{0} " & PTStrings.TokenizeResource("col.total")), Nothing, Nothing, Nothing)

        PtGridView.CreateDataColumn("col.cash.excess", GetType(Double), Nothing, DevExpress.Utils.HorzAlignment.Far, PTGridColumnType.Normal, PTGridFormatType.NonPriceValueString, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("col.buy.quantity", GetType(Integer), Nothing, DevExpress.Utils.HorzAlignment.Far, PTGridColumnType.Normal, PTGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.buy.quantity", "{0}"), Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("col.sell.quantity", GetType(Integer), Nothing, DevExpress.Utils.HorzAlignment.Far, PTGridColumnType.Normal, PTGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.sell.quantity", "{0}"), Nothing, Nothing, Nothing)

        PtGridView.CreateDataColumn("col.size", GetType(Integer), Nothing, DevExpress.Utils.HorzAlignment.Far, PTGridColumnType.NumericUpDown, PTGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, New PTGridDEView.SummaryInfo(DevExpress.Data.SummaryItemType.Sum, "col.size", "{0}"), Nothing, Nothing, Nothing)
        PtGridView.CreateDataColumn("col.status", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Near, PTGridColumnType.Normal, PTGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, 100)
        PtGridView.CreateDataColumn("position_number", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Far, PTGridColumnType.NotShownInGrid, PTGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        PtGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)
        PtGridView.OptionsView.ShowFooter = True

    End Sub

    ''' <summary>
    ''' Hides the single-account parts of the base order form; reapplied on load and after each
    ''' style update.
    ''' </summary>
    Private Sub SetControlVisibility()

        PanelAccount.Visible = False
        LabelCommissionBuy.Visible = False
        LabelCommissionSell.Visible = False
        LabelAcc.Visible = False
        LabelStatus.Visible = False

    End Sub

    ''' <summary>
    ''' Called from other threads too, so it re-enters itself on the UI thread through the top-level
    ''' control when the form is hosted, else through the form. When enabling, the limit box is on
    ''' only for STOP and LIMIT, and the order type extension only for non-market orders with more
    ''' than one choice. When disabling, those two keep their state.
    ''' </summary>
    Private Sub EnableControls(blnEnabled As Boolean)

        If Me.InvokeRequired Then
            If Me.TopLevelControl IsNot Nothing Then
                Me.TopLevelControl.Invoke(New EnableControlsDelegate(AddressOf EnableControls), blnEnabled)
            Else
                Me.Invoke(New EnableControlsDelegate(AddressOf EnableControls), blnEnabled)
            End If
        Else
            cboProduct.Enabled = blnEnabled
            cboTenor.Enabled = blnEnabled
            cboOrderType.Enabled = blnEnabled
            NumericUpDownSize.Enabled = blnEnabled
            If (blnEnabled AndAlso cboOrderType.SelectedItem IsNot Nothing) Then
                Dim orderType As BridgeTraderOrderType = DirectCast(cboOrderType.SelectedItem, Models.PTListItem(Of BridgeTraderOrderType)).valueObject
                NumericUpDownLimit.Enabled = ((orderType = BridgeTraderOrderType.STOP) OrElse (orderType = BridgeTraderOrderType.LIMIT))
                cboOrderTypeExt.Enabled = ((orderType <> BridgeTraderOrderType.MARKET) AndAlso (cboOrderTypeExt.Items.Count > 1))
            End If
            RadioButtonCall.Enabled = blnEnabled
            RadioButtonCash.Enabled = blnEnabled
            RadioButtonPut.Enabled = blnEnabled
            RadioButtonOne.Enabled = blnEnabled
            RadioButtonHundred.Enabled = blnEnabled
            RadioButtonTen.Enabled = blnEnabled
            BuySellButtonEnabled()
        End If

    End Sub

    Private Delegate Sub EnableControlsDelegate(ByVal blnEnabled As Boolean)

    ''' <summary>
    ''' Replaced by the account's balance list on every rebuild.
    ''' </summary>
    Private mAccountBalances As New ArrayList
    ''' <summary>
    ''' When True, UpdateRow computes sizes from positions or the master size; when False it only
    ''' restores saved sizes.
    ''' </summary>
    Private mBlnUpdateSize As Boolean = True

    ''' <summary>
    ''' Rebuilds all rows from the account balances. An exception passed from an account update is
    ''' rethrown wrapped. With no balances it reloads the account and, outside ADD_TO_ORDER and
    ''' PARTIAL, waits for a later update. The open position is then moved to the group-level
    ''' position, sizes are snapshotted, and rows are merged and totals refreshed.
    ''' </summary>
    Private Sub InitializeTheRows(ex As Exception)

        If mDontUpdate Then
            Exit Sub
        End If

        If mAccount Is Nothing Or PtGridDE Is Nothing Then
            Exit Sub
        End If

        mAccountBalances.Clear()

        If ex IsNot Nothing Then
            Throw New Exception("InitializeTheRows() init exception: " & ex.Message, ex)
        End If

        mAccountBalances = mAccount.Balances

        If mAccountBalances.Count = 0 Then
            mAccount.Reload()
            If Not (mOperation = Models.PTOrderOperationType.ADD_TO_ORDER Or mOperation = Models.PTOrderOperationType.PARTIAL) Then
                Exit Sub
            End If
        End If

        ' From here every exit path must restore the cursor and clear mDontUpdate, which the empty
        ' check and the Finally block do.
        UpdateCursor(Cursors.WaitCursor)

        mDontUpdate = True

        If mAccountBalances.Count = 0 Then
            UpdateCursor(Cursors.Default)
            mDontUpdate = False
            Exit Sub
        End If
        If mOpenPosition IsNot Nothing Then

            mGroupOrderNumber = mOpenPosition.GroupOrderNumber

            ' A member order of the group is swapped for the group's own position so UpdateRow can
            ' find each account's share by group number.
            If mOpenPosition.OrderNumber <> mOpenPosition.GroupOrderNumber Then
                mOpenPosition = mAccount.GroupOpenPosition(mOpenPosition.GroupOrderNumber)
            End If
        ElseIf mGroupOrderNumber > 0 Then
            mOpenPosition = mAccount.GroupOpenPosition(mGroupOrderNumber)
        End If

        Try
            UpdateCursor(Cursors.WaitCursor)
            ' In ADD_TO_ORDER and PARTIAL the earlier snapshot is kept, so UpdateRow can cap those
            ' sizes by each position's quantity.
            If Not (mOperation = Models.PTOrderOperationType.ADD_TO_ORDER Or mOperation = Models.PTOrderOperationType.PARTIAL) Then
                SaveSizeValues()
            End If

            ' Keyed by account text: every current row first gets a match-only entry with no
            ' update data, then each balance account replaces or adds its entry. Keys must match
            ' as strings for that replacement to happen.
            Dim bulkUpdateRows As Dictionary(Of String, PTGridDEView.bulkMatchUpdateData) = New Dictionary(Of String, PTGridDEView.bulkMatchUpdateData)
            For row = 0 To PtGridView.DataRowCount - 1
                Dim accountNm As String = PtGridView.GetRowCellValue(row, "col.account").ToString
                ' Note Matching on account number only
                Dim rowMatch As PTGridRow = New PTGridRow()
                rowMatch("col.account") = accountNm
                bulkUpdateRows(accountNm) = New PTGridDEView.bulkMatchUpdateData(rowMatch, Nothing, False)
            Next

            For Each groupAccBalInfo As IBTAccountBalanceInfo In mAccountBalances
                ' Exiting inside the Try still runs Finally, so the cursor and mDontUpdate are
                ' reset.
                If mClosing Then
                    Exit Sub
                End If

                Dim rowMatch As PTGridRow = New PTGridRow()
                Dim rowUpdate As PTGridRow = New PTGridRow()
                rowMatch("col.account") = groupAccBalInfo.AccountNumber
                UpdateRow(rowUpdate, groupAccBalInfo)
                Dim grpStat = FindGroupStatusAccount(CLng(groupAccBalInfo.AccountNumber))
                If (grpStat IsNot Nothing) Then
                    rowUpdate("col.status") = grpStat.status
                End If
                bulkUpdateRows(groupAccBalInfo.AccountNumber) = New PTGridDEView.bulkMatchUpdateData(rowMatch, rowUpdate, True)
            Next

            PtGridView.MergeData(bulkUpdateRows.Values.ToList(), False)
            ' Totals must be recomputed after the merge because they are read back from the grid.
            UpdateMinAndTotalSize()

        Catch ex2 As Exception
            mMsgBox.ErrorMsg(ex2)
        Finally
            UpdateCursor(Cursors.Default)
            mDontUpdate = False
        End Try

        mEnableBuySellButtons = True

        ' Adding to or partly closing a group locks every control except order type, and the
        ' master size shows the row total.
        If (mOperation = Models.PTOrderOperationType.ADD_TO_ORDER Or mOperation = Models.PTOrderOperationType.PARTIAL) Then
            EnableControls(False)
            NumericUpDownSize.Value = CDec(mTotalSize)
            cboOrderType.Enabled = True
        Else
            EnableControls(True)
        End If

    End Sub

    ''' <summary>
    ''' Linear search returning the first status for the account, or Nothing, which leaves the
    ''' status cell blank.
    ''' </summary>
    Private Function FindGroupStatusAccount(ByVal acctNum As Long) As PTGroupOrderStatus

        For Each grpStat As PTGroupOrderStatus In mGroupOrderStatus
            If (grpStat.accountNumber = acctNum) Then
                Return grpStat
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Sums all row sizes into mTotalSize. mMinSize stays 0 until the first row with a positive
    ''' size, then starts at a large sentinel and takes the smallest GetTotalQuantityForPosition
    ''' result among accounts with positive sizes. Sizes 0, 4 and 2 give a total of 6, with the
    ''' minimum taken over the last two rows. If every account lookup fails, the sentinel remains;
    ''' lookup exceptions are swallowed per row.
    ''' </summary>
    Private Sub UpdateMinAndTotalSize()


        Dim foundSize As Boolean = False
        mTotalSize = 0
        mMinSize = 0

        For i As Integer = 0 To PtGridView.DataRowCount - 1

            Dim sizeInt As Long = 0
            Dim sizeString As String = PtGridView.GetRowCellValue(i, "col.size").ToString()

            If sizeString <> "" Then
                mTotalSize += Utilities.Conversion.StrToDouble(sizeString)
                sizeInt = CLng(Utilities.Conversion.StrToDouble(sizeString))
            End If

            If sizeInt > 0 AndAlso Not foundSize Then
                foundSize = True
                mMinSize = 9999999999999.0
            End If
            If foundSize Then
                Dim strAccount As String = PtGridView.GetRowCellValue(i, "col.account").ToString

                If Not String.IsNullOrEmpty(strAccount) Then
                    Dim acc As IBTAccount = Nothing
                    Try
                        acc = mApplication.bridgeTrader.Accounts.GetAccount(strAccount)
                        If (acc IsNot Nothing) Then
                            'Note 08/11/17: The "size" box is not filtering active vs inactive positions out of its validation. Therefore mMinSize does 
                            'not reflect the smallest active position account. Therefore mMinSize should always point at the smallest active position account.
                            Dim groupPosition As Long = GetTotalQuantityForPosition(strAccount, acc.OpenPositionByGroupOrderNumber(mGroupOrderNumber, strAccount), sizeInt)
                            If sizeInt > 0 AndAlso groupPosition < mMinSize Then
                                mMinSize = groupPosition
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                End If

            End If

        Next

        If (mOperation = Models.PTOrderOperationType.ADD_TO_ORDER Or mOperation = Models.PTOrderOperationType.PARTIAL) Then
            NumericUpDownSize.Value = CDec(mTotalSize)
        End If

        ' Strikes are refreshed after the sizes change.
        UpdateStrikesOnConfigChange()

    End Sub

    ''' <summary>
    ''' Fills account, cash excess and summed buy and sell quantities, from spot summaries when Cash
    ''' is checked and option summaries otherwise, filtered by the product text. In ADD_TO_ORDER or
    ''' PARTIAL the size is the account's share of the group position, capped by a positive saved
    ''' size: saved 8 with quantity 5 gives 5, saved 3 gives 3. Without a snapshot it is the full
    ''' quantity. Otherwise saved sizes are restored, with master size times multiplier as the
    ''' default.
    ''' </summary>
    Private Sub UpdateRow(ByRef row As PTGridRow, ByRef groupAccBalInfo As IBTAccountBalanceInfo)

        row("col.account") = groupAccBalInfo.AccountNumber.ToString
        row("col.cash.excess") = groupAccBalInfo.CashExcess

        Dim currentAcntProductSummaries As List(Of IBTAccountProductSummary)

        Dim strProdTxt As String = GetProductText()

        If RadioButtonCash.Checked Then

            currentAcntProductSummaries = mAccount.SpotSummary(groupAccBalInfo.AccountNumber, strProdTxt)

        Else

            currentAcntProductSummaries = mAccount.OptionSummary(groupAccBalInfo.AccountNumber, strProdTxt)

        End If

        ' product summary
        If currentAcntProductSummaries Is Nothing Then
            row("col.buy.quantity") = 0
            row("col.sell.quantity") = 0
        Else
            Dim _buy As Double = 0
            Dim _sell As Double = 0

            For Each acntProductSummary As IBTAccountProductSummary In currentAcntProductSummaries
                _buy += acntProductSummary.QuantityBuy
                _sell += acntProductSummary.QuantitySell
            Next

            row("col.buy.quantity") = _buy
            row("col.sell.quantity") = _sell

        End If

        If (mBlnUpdateSize) Then

            Dim intSize As Double
            Dim savedSize As Double

            If mOperation = Models.PTOrderOperationType.ADD_TO_ORDER Or mOperation = Models.PTOrderOperationType.PARTIAL Then
                If (mOpenPosition IsNot Nothing) Then
                    Dim groupPosition As IBTOpenPosition = Nothing
                    groupPosition = mAccount.OpenPositionByGroupOrderNumber(mOpenPosition.GroupOrderNumber, groupAccBalInfo.AccountNumber.ToString)
                    If (groupPosition IsNot Nothing) Then
                        row("col.order.number") = groupPosition.OrderNumber.ToString
                        row("position_number") = groupPosition.PositionNumber.ToString
                        ' A snapshot with no positive entry for this account leaves savedSize at
                        ' 0, and a missing group position leaves intSize at 0; either way the size
                        ' written is 0.
                        If mSaveSize.Count > 0 Then
                            For Each s As saveSize In mSaveSize
                                If s.orderSize > 0 And s.acctNum = CLng(groupAccBalInfo.AccountNumber) Then
                                    savedSize = s.orderSize
                                    Exit For
                                End If
                            Next
                            If savedSize > groupPosition.Quantity Then
                                intSize = groupPosition.Quantity
                            Else
                                intSize = savedSize
                            End If
                        Else
                            intSize = groupPosition.Quantity
                        End If
                    End If
                End If
                row("col.size") = intSize
            Else
                ReloadSavedSizes(groupAccBalInfo.AccountNumber, row, CStr(GetLotSizeForAccount(CInt(groupAccBalInfo.AccountNumber))))
            End If

        Else
            ReloadSavedSizes(groupAccBalInfo.AccountNumber, row, "")
        End If

    End Sub

    ''' <summary>
    ''' The first snapshot entry for the account wins, even when its size is 0. The default applies
    ''' only when there is no entry and it is non-empty, so an empty default leaves the size cell
    ''' untouched.
    ''' </summary>
    Private Sub ReloadSavedSizes(ByVal accountNumber As String, ByVal row As PTGridRow, ByVal strDefault As String)

        Dim blnFound As Boolean = False
        For Each s As saveSize In mSaveSize
            If s.acctNum = CLng(accountNumber) Then
                row("col.size") = s.orderSize
                blnFound = True
                Exit For
            End If
        Next
        If Not blnFound And Len(strDefault) > 0 Then
            row("col.size") = strDefault
        End If
    End Sub

    ''' <summary>
    ''' Runs only with a live handle, a running application, and no close, rebuild or order in
    ''' progress. Failures, including a wrapped update exception, are logged rather than shown.
    ''' </summary>
    Protected Overrides Sub Account_OnUpdate(e As accountUpdateEventArgs)
        If Me.IsHandleCreated AndAlso Not Me.IsDisposed Then
            If Main.Main.ptApplication.running AndAlso Not mClosing AndAlso Not mDontUpdate Then
                Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("PTFormGroupOrder_Account_OnUpdate{0}", If(Not String.IsNullOrEmpty(e.ReloadReason), $"({e.ReloadReason})", "")), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.DEBUG)
                Try
                    InitializeTheRows(e.Exception)
                Catch ex As Exception
                    Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg("PTFormGroupOrder.AccountUpdate", ex)
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Spreads the master size to the rows again before the base handles the account info change.
    ''' </summary>
    Protected Overrides Sub AccountInfoUpdate()

        If mApplication.running AndAlso Not mClosing AndAlso Not mDontUpdate Then
            NumericUpDownSize_ValueChanged(Me, EventArgs.Empty)
            MyBase.AccountInfoUpdate()
        End If

    End Sub

    ''' <summary>
    ''' Shows the group number rather than a member order number, so mOpenPosition must be set.
    ''' </summary>
    Protected Overrides ReadOnly Property OrderNumberText As String
        Get
            Return mOpenPosition.GroupOrderNumber.ToString
        End Get
    End Property

    Protected Overrides Sub OnLoadCore()

        SetControlVisibility()
        If mFormActivated Then
            Me.Cursor = Cursors.Default
        End If

        MyBase.OnLoadCore()

    End Sub

    Public Overrides Sub UpdateStyle()

        MyBase.UpdateStyle()
        SetControlVisibility()

    End Sub

    ''' <summary>
    ''' Outside ADD_TO_ORDER and PARTIAL, overwrites every row's size with master size times the
    ''' account multiplier, discarding per-row edits: master 2 with multiplier 100 gives 200. In
    ''' those two modes rows keep their position-based sizes.
    ''' </summary>
    Private Sub NumericUpDownSize_ValueChanged(sender As Object, e As EventArgs)
        If Not (mOperation = Models.PTOrderOperationType.ADD_TO_ORDER Or mOperation = Models.PTOrderOperationType.PARTIAL) Then

            For i = 0 To PtGridView.DataRowCount - 1
                Dim accountNumber As Integer = CInt(PtGridView.GetRowCellValue(i, "col.account"))
                Dim lotSize As Double = GetLotSizeForAccount(accountNumber)

                PtGridView.SetRowCellValue(i, "col.size", lotSize)

            Next

        End If
    End Sub

    Private Sub PTFormGroupOrder_Activated(sender As System.Object, e As System.EventArgs) Handles Me.Activated

        ' The first activation builds the rows; later activations leave them alone.
        If (Not Me.DesignMode AndAlso Not mFormActivated) Then
            mFormActivated = True
            InitializeTheRows(Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Buy and Sell differ only in the indicator and share one group ticket path.
    ''' </summary>
    Protected Overrides Sub ButtonBuy_Click(sender As Object, e As EventArgs)
        ProcessGroupOrder_hlpr(BridgeTraderBuyIndicator.BuyIndicatorBuy, PTOrder.orderMethods.group_ticket)
    End Sub

    Protected Overrides Sub ButtonSell_Click(sender As Object, e As EventArgs)
        ProcessGroupOrder_hlpr(BridgeTraderBuyIndicator.BuyIndicatorSell, PTOrder.orderMethods.group_ticket)
    End Sub

    ''' <summary>
    ''' Interlocked.Exchange lets only the click that finds the flag at 0 proceed, so repeated
    ''' clicks are ignored. The monitor and mDontUpdate stay held until ResetFormUI, which must run
    ''' on the same thread because Monitor.Exit requires the owning thread.
    ''' </summary>
    Private Sub ProcessGroupOrder_hlpr(ByVal buyOrSell As BridgeTraderBuyIndicator, orderMethod As PTOrder.orderMethods)

        If Threading.Interlocked.Exchange(sellBuyButtonClickSyncPrimitive, 1) = 0 Then
            Threading.Monitor.Enter(orderInProgressSyncObject)
            mDontUpdate = True
            PlaceAnOrder_hlpr(buyOrSell, orderMethod)
        End If
    End Sub

    Protected Overrides Sub ResetFormUI()

        ' Releases only while the click flag is set, so a reset without a pending order never
        ' exits an unheld monitor. The flag is cleared last, so a new click cannot start before
        ' the monitor is released.
        If Threading.Interlocked.Read(sellBuyButtonClickSyncPrimitive) = 1 Then
            MyBase.ResetFormUI()
            mDontUpdate = False
            Threading.Monitor.Exit(orderInProgressSyncObject)
            BuySellButtonEnabled()
            Threading.Interlocked.Exchange(sellBuyButtonClickSyncPrimitive, 0)
        End If

    End Sub

    Private Delegate Function GetProductTextDelegate() As String
    ''' <summary>
    ''' The product combo text is the product filter for the account summaries in UpdateRow.
    ''' </summary>
    Private Function GetProductText() As String

        Return cboProduct.Text

    End Function

    ''' <summary>
    ''' Price configuration can change strikes and position totals, so the minimum and total sizes
    ''' are recomputed after the base.
    ''' </summary>
    Protected Overrides Sub PriceConfigChange()
        MyBase.PriceConfigChange()
        UpdateMinAndTotalSize()
    End Sub

    ''' <summary>
    ''' Sets the row spin bounds from 0 to the application quantity limit. In PARTIAL the maximum is
    ''' the account's share of the group position, for example 0 to 7 with 7 left. In ADD_TO_ORDER
    ''' with a closed group position, it is the quantity of the position in the hidden column.
    ''' </summary>
    Private Sub PtGridView_SpinEditCellClicked(sender As Object, e As PTGridDEBandedGridViewBase.spinEditCellClickArgs) Handles PtGridView.SpinEditCellClicked

        Dim maxValue As Long = Main.Main.ptApplication.QuantityLimit

        If mOperation = Models.PTOrderOperationType.PARTIAL Then
            Dim groupAccount As String = e.Row("col.account").ToString()
            Dim groupPosition As IBTOpenPosition = mApplication.bridgeTrader.Accounts.GetAccount(groupAccount).OpenPositionByGroupOrderNumber(mGroupOrderNumber, groupAccount)
            If groupPosition IsNot Nothing Then
                maxValue = groupPosition.Quantity
            End If
        ElseIf (mOperation = Models.PTOrderOperationType.ADD_TO_ORDER AndAlso Not mOpenPosition.isOpen) Then
            Dim groupPosition As IBTOpenPosition = mAccount.OpenPositionByPositionNumber(CLng(e.Row("position_number")))
            If groupPosition IsNot Nothing Then
                maxValue = groupPosition.Quantity
            End If
        End If

        e.MinValue = 0
        e.MaxValue = maxValue
    End Sub

    ''' <summary>
    ''' Keeps the grid box filling the form, leaving 10 pixels on the right and 24 at the bottom.
    ''' </summary>
    Private Sub PTFormGroupOrder_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        gbGrid.Width = Me.ClientSize.Width - gbGrid.Location.X - 10
        gbGrid.Height = Me.ClientSize.Height - gbGrid.Location.Y - 24

    End Sub
End Class
End Namespace
