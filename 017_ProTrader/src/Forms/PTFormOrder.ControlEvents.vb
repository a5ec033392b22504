' Handles the order form's control events: choosing order type and time in force, switching
' product, changing tenor or strike, and receiving price updates. These keep the buy/sell
' captions, the limit/stop price box and the option strike bounds consistent with the current
' selection. A product change resets the side buttons and refreshes the price. It then reloads the
' expiry list on the UI thread and moves price throttling from the previous product to the new
' one. Strike bounds come from the option quote range. Quantities are computed as contract size
' times lot size.
Imports Models.Application
Imports Models.Services
Imports ProTrader.Utilities
Imports ProTrader.Trading
Imports ProTrader.ExtractField
Imports Models
Imports PTStrings.Constants
Imports PTPresentation

Imports BridgeTrader.BridgeTraderLink.ExtractField
Imports BridgeTraderInterfaces

Imports FxBPricesInterfaces
Imports FxBPricesInterfaces.Extensions.FxBPricesInterfaceHelpers

Imports Models.Models.Extensions

Imports ProTrader.Base


Namespace Forms
Partial Public Class PTFormOrder
    Inherits PTFormPrices
    Implements Base.IOrderForm

    ''' <summary>
    ''' Rebuilds both side captions for the chosen order type. Stop and limit orders show a
    ''' localized label, then the limit box price on a new line. Market orders show the button's Tag
    ''' text with the last bid (sell) or last ask (buy). The time-in-force list and the contingent
    ''' box are then refreshed.
    ''' </summary>
    Private Sub cboOrderType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboOrderType.SelectedIndexChanged
        If DesignMode Then Exit Sub
        Try
            ' Both an order type and a product must be selected before any caption is built.
            If cboOrderType.SelectedIndex < 0 Or cboProduct.SelectedIndex < 0 Then Exit Sub

            Select Case CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderOrderType)).valueObject
                Case BridgeTraderOrderType.Stop
                    ButtonSell.Text = mStrings.GetValue("button.sell.stop") & vbCrLf _
                    & mAtSymbol & "  " & Format.FormatPrice(NumericUpDownLimit.Value, Me.product, False)
                    ButtonBuy.Text = mStrings.GetValue("button.buy.stop") & vbCrLf _
                    & mAtSymbol & "  " & Format.FormatPrice(NumericUpDownLimit.Value, Me.product, False)
                Case BridgeTraderOrderType.Market
                    ButtonSell.Text = CStr(ButtonSell.Tag) & "  " & mAtSymbol & "  " _
                                        & Format.FormatPrice(mLastBid, Me.product, False)
                    ButtonBuy.Text = CStr(ButtonBuy.Tag) & "  " & mAtSymbol & "  " _
                                        & Format.FormatPrice(mLastAsk, Me.product, False)
                Case BridgeTraderOrderType.Limit
                    ButtonSell.Text = mStrings.GetValue("button.sell.limit") & vbCrLf _
                    & mAtSymbol & "  " & Format.FormatPrice(NumericUpDownLimit.Value, Me.product, False)
                    ButtonBuy.Text = mStrings.GetValue("button.buy.limit") & vbCrLf _
                    & mAtSymbol & "  " & Format.FormatPrice(NumericUpDownLimit.Value, Me.product, False)
            End Select
            ' Time-in-force choices depend on the order type, so they are refilled after every
            ' type change.
            FillExtCombos(CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderOrderType)).valueObject, cboOrderTypeExt)
            FillNumericUpDownContingent()
            ' The price box is editable only for stop and limit orders; market orders price off
            ' the live bid and ask.
            NumericUpDownLimit.Enabled = (CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderOrderType)).valueObject = BridgeTraderOrderType.Stop _
                                 OrElse CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderOrderType)).valueObject = BridgeTraderOrderType.Limit)
            ' Time in force is locked for market orders, and also when the list holds one entry or
            ' none, since there is nothing to choose.
            cboOrderTypeExt.Enabled = CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderOrderType)).valueObject <> BridgeTraderOrderType.Market AndAlso cboOrderTypeExt.Items.Count > 1

        Catch ex As Exception
            ' Failures go only to AppMsgBox.DebugMsg here, unlike the other handlers, which show
            ' mMsgBox.ErrorMsg.
            ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Seeds the price box with a computed starting price when it has not been set yet, then sets a
    ''' tooltip describing the chosen time in force.
    ''' </summary>
    Private Sub cboOrderTypeExt_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboOrderTypeExt.SelectedIndexChanged
        If DesignMode Then Exit Sub

        Dim isOfrHilited As Boolean
        Dim TickForClose As Double

        Try
            ' The box's minimum serves as the "not yet priced" marker. SetLimitIncrement makes
            ' Minimum equal to the increment, so with 4 or more decimal places a box still at
            ' 0.0001 is treated as unset.
            If NumericUpDownLimit.Value = NumericUpDownLimit.Minimum Then

                Dim bestPrice As Double
                If mOperation = PTOrderOperationType.PTOrderOperationClose Then
                    ' Close orders take their start price from GetStopLimitValueForClose. Other
                    ' operations start from the displayed fill price for the current side, which
                    ' GetStopLimitValue then adjusts for order type and operation.
                    bestPrice = GetStopLimitValueForClose(TickForClose)
                Else
                    bestPrice = GetDisplayedFillPrice(IsBuy, isOfrHilited)
                    bestPrice = GetStopLimitValue(bestPrice, product, CType(cboOrderType.SelectedItem, PTListItem(Of BridgeTraderOrderType)).valueObject, mOperation)
                End If

                ' Decimal places and increment are set before assigning the value, and the minimum
                ' is raised to the increment.
                SetLimitIncrement(Models.Application.ApplicationModel.GetSymbolDecimalPlaces(product), NumericUpDownLimit)

                ' Option exercise keeps whatever value the box already holds.
                If mOperation <> PTOrderOperationType.PTOrderOperationOptionExercise Then
                    ' NumericUpDown throws when the value falls outside Minimum..Maximum. Such an
                    ' error reaches the Catch below and is shown to the user.
                    NumericUpDownLimit.Value = CDec(bestPrice)
                End If

            End If

            If Not cboOrderTypeExt.SelectedItem Is Nothing Then
                ' Each known time in force gets its own localized tooltip; any other value clears
                ' it.
                Select Case CType(cboOrderTypeExt.SelectedItem, PTListItem(Of BridgeTraderTimeInForce)).valueObject
                    Case BridgeTraderTimeInForce.GTCTimeInForce
                        ToolTip.SetToolTip(cboOrderTypeExt, mStrings.GetValue("ttip.order.good.until.cancel"))
                    Case BridgeTraderTimeInForce.GoodTillDate
                        ToolTip.SetToolTip(cboOrderTypeExt, mStrings.GetValue("ttip.order.good.to.week"))
                    Case BridgeTraderTimeInForce.DayTimeInForce
                        ToolTip.SetToolTip(cboOrderTypeExt, mStrings.GetValue("ttip.order.end.of.day"))
                    Case BridgeTraderTimeInForce.ExerciseMarket
                        ToolTip.SetToolTip(cboOrderTypeExt, mStrings.GetValue("lbl.order.excercise.market"))
                    Case Else
                        ToolTip.SetToolTip(cboOrderTypeExt, "")
                End Select
            End If

        Catch ex As Exception
            ' The cursor is reset before the error box opens, so the wait cursor is not shown
            ' during the message; Finally resets it again.
            Cursor = System.Windows.Forms.Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Cursor = System.Windows.Forms.Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Enter submits only when exactly one side button is enabled. With both or neither enabled,
    ''' focus moves to the product combo rather than picking a side.
    ''' </summary>
    Private Sub PTFormOrder_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Enter Then
            If ButtonBuy.Enabled And Not ButtonSell.Enabled Then
                Me.ButtonBuy_Click(sender, e)
            ElseIf Not ButtonBuy.Enabled And ButtonSell.Enabled Then
                Me.ButtonSell_Click(sender, e)
            Else
                cboProduct.Focus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Tenor changes are ignored until the form has loaded, so filling the combo during setup does
    ''' not trigger strike updates.
    ''' </summary>
    Private Sub cboTenor_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTenor.SelectedIndexChanged
        If DesignMode OrElse Not mFormLoaded Then Exit Sub
        UpdateStrikesOnConfigChange()

    End Sub

    ''' <summary>
    ''' A strike change reprices the form without a company price.
    ''' </summary>
    Private Sub NumericUpDownStrike_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownStrike.ValueChanged
        If DesignMode OrElse Not mFormLoaded Then Exit Sub
        Me.UpdatePrice(Nothing, False, False)
    End Sub

    ''' <summary>
    ''' Only price updates whose symbol equals the form's current product are accepted.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(Symbol As FxBPricesInterfaces.ISymbol) As Boolean
        Return Symbol.Symbol = product
    End Function

    Protected Overrides Sub OnFormUpdatePriceCore(companyPrice As FxBPricesInterfaces.ICompanyPrices)
        Try
            ' Exceptions are logged here and not passed back to the caller of this override.
            UpdatePrice(companyPrice, False, False)
        Catch ex As Exception
            ApplicationModel.AppMsgBox.DebugMsg(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form to a newly selected product. It resets the strike box, captions and
    ''' status, requests a price, reloads expiries, adjusts throttling and recalculates the
    ''' contingent box.
    ''' </summary>
    Protected Overridable Sub cboProduct_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboProduct.SelectedIndexChanged
        If DesignMode Then Exit Sub
        Try
            Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' Stored before the selection check, so this becomes Nothing when the combo's
            ' selection is cleared.
            mSelectedProduct = CType(cboProduct.SelectedItem, PTListItem(Of String))

            ' Close operations keep their expiry list; other operations clear it for the new
            ' product.
            If mOperation <> PTOrderOperationType.PTOrderOperationClose Then clearComboExpiry()

            ' OPTION ORDER VALUE
            NumericUpDownStrike.Increment = 1
            ' The strike box is widened to 0..mMAX_VALUE with step 1, so a strike left from the
            ' previous product cannot break the bounds. UpdateStrike narrows them later.
            NumericUpDownStrike.Maximum = mMAX_VALUE 'set new max value
            NumericUpDownStrike.Minimum = 0

            SetWindowTitle()

            ' Even on this early exit, Finally still notifies the workspace and restores the
            ' cursor.
            If cboProduct.SelectedIndex < 0 Then Exit Sub

            ' Buttons that were enabled are disabled during the switch and flagged to come back on
            ' the next price update.
            If mEnableBuySellButtons Then
                mEnableBuySellButtons = False
                mEnableButtonsOnPriceUpdate = True
            End If

            Me.BuySellButtonEnabled()
            ' Captions fall back to the plain Tag text until a fresh price arrives.
            Me.ButtonBuy.Text = Me.ButtonBuy.Tag
            Me.ButtonSell.Text = Me.ButtonSell.Tag

            LabelStatus.Text = ""
            UpdatePrice(Nothing, False, True)

            ' UpdateExpiry touches cboTenor, so it is marshalled to that control's thread, using
            ' the top-level control's Invoke when one exists.
            If cboTenor.InvokeRequired Then
                If Not TopLevelControl Is Nothing Then
                    TopLevelControl.Invoke(New UpdateExpiryDelegate(AddressOf UpdateExpiry))
                Else
                    cboTenor.Invoke(New UpdateExpiryDelegate(AddressOf UpdateExpiry))
                End If
            Else
                UpdateExpiry()
            End If
            ' The new product is removed from throttling. The previous one is reset to default
            ' before mPreviousProduct is overwritten, so that reset has to come before the
            ' assignment.
            If Not String.IsNullOrEmpty(Me.product) Then
                ProTrader.Main.Main.ptApplication.ThrottleRemove(Me.product)
            End If
            If Not mPreviousProduct Is Nothing AndAlso mPreviousProduct.Length > 0 Then
                ProTrader.Main.Main.ptApplication.ThrottleResetToDefault(mPreviousProduct)
            End If
            mPreviousProduct = Me.product

            Me.FillNumericUpDownContingent()
            ' Cash products stop here; only option products set mUpdateStrikeParam.
            If RadioButtonCash.Checked Then
                Exit Sub
            End If

            mUpdateStrikeParam = True
        Catch ex As Exception
            Cursor = System.Windows.Forms.Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            ' Runs on every path, including the early exits above, so the workspace is notified
            ' even when no product is selected.
            NotifyWorkspaceChanged()
            Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub CheckBoxCommission_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxCommission.Click
        ' The commission text box is shown only while the checkbox is ticked.
        TextBoxCommission.Visible = CheckBoxCommission.Checked
    End Sub


    ''' <summary>
    ''' Refreshes the account under a wait cursor. Errors are shown to the user, and the cursor is
    ''' restored on every path.
    ''' </summary>
    Private Sub TextBoxAcc_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Cursor = System.Windows.Forms.Cursors.WaitCursor
            Me.UpdateAccount()

        Catch ex As Exception
            mMsgBox.ErrorMsg(ex)
        Finally
            Cursor = System.Windows.Forms.Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Sets the status text on the UI thread, re-invoking itself through dlgSetStatus when called
    ''' from another thread.
    ''' </summary>
    Protected Sub SetStatus(ByVal text As String)
        If LabelStatus.InvokeRequired Then
            If Not TopLevelControl Is Nothing Then
                TopLevelControl.Invoke(New dlgSetStatus(AddressOf SetStatus), New Object() {text})
            Else
                LabelStatus.Invoke(New dlgSetStatus(AddressOf SetStatus), New Object() {text})
            End If
        Else
            ' A temporary auto-sized label measures the text. Text wider than the status label is
            ' aligned top-left so it starts at the top; shorter text is centred vertically.
            Dim lblTest As Label = New Label()
            lblTest.AutoSize = True
            lblTest.Text = text

            If lblTest.Width > LabelStatus.Width Then
                LabelStatus.TextAlign = System.Drawing.ContentAlignment.TopLeft
            Else
                LabelStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            End If
            LabelStatus.Text = text
        End If

    End Sub

    Protected Overridable Sub SetTitleStrings()
        ' Skipped in the designer, like the event handlers in this class.
        If DesignMode Then Exit Sub
        mChangeTitle = mStrings.GetValue("title.change.order")
        mCloseTitle = mStrings.GetValue("title.close.order")
        mCreateTitle_ = mStrings.GetValue("title.create.order._")
        mCreateTitle = mStrings.GetValue("title.create.order")
    End Sub

    ''' <summary>
    ''' Controls with 4 or more decimal places step by 0.0001; all others step by 0.01, since
    ''' Decimal(1,0,0,False,n) is 1 scaled by 10^-n. For example, 5 places gives step 0.0001, and 2
    ''' places gives 0.01. The minimum equals the step, so the box can never reach zero.
    ''' </summary>
    Private Sub SetLimitIncrement(ByVal decimalPlaces As Integer, ByRef numUpDown As NumericUpDown)
        numUpDown.DecimalPlaces = decimalPlaces
        If numUpDown.DecimalPlaces >= 4 Then
            numUpDown.Increment = New Decimal(1, 0, 0, False, CType(4, Byte))
        Else
            numUpDown.Increment = New Decimal(1, 0, 0, False, CType(2, Byte))
        End If
        numUpDown.Minimum = numUpDown.Increment
    End Sub

    ''' <summary>
    ''' Selects the entries matching the open position's order type and time in force. A combo with
    ''' no matching entry keeps its current selection.
    ''' </summary>
    Private Sub SetTypeFromOpenPosition()
        Dim type As PTListItem(Of BridgeTraderOrderType)
        Dim inForce As PTListItem(Of BridgeTraderTimeInForce)

        For Each type In cboOrderType.Items
            If type.valueObject = mOpenPosition.OrderType Then
                cboOrderType.SelectedIndex = cboOrderType.Items.IndexOf(type)
                Exit For
            End If
        Next

        ' Matched after the order type, whose change handler refills this combo through
        ' FillExtCombos.
        For Each inForce In cboOrderTypeExt.Items
            If inForce.valueObject = mOpenPosition.TimeInForce Then
                cboOrderTypeExt.SelectedIndex = cboOrderTypeExt.Items.IndexOf(inForce)
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reloads the expiry list and tries to keep the previously selected index. Close and exercise
    ''' operations use the position's expiries; other operations use the application list for the
    ''' product. If the list is Nothing, the combo stays empty.
    ''' </summary>
    Private Sub UpdateExpiry()
        Dim activeExpires As List(Of PTListItem(Of ExpiryDisplay))

        Dim index As Integer = cboTenor.SelectedIndex
        clearComboExpiry()
        Select Case OperationType
            Case PTOrderOperationType.PTOrderOperationClose,
                 PTOrderOperationType.PTOrderOperationOptionExercise
                activeExpires = GetExpiryForCloseOrder()
            Case Else
                activeExpires = ProTrader.Main.Main.ptApplication.ExpiryList(Me.product)
        End Select

        If Not activeExpires Is Nothing Then
            PTListItem(Of ExpiryDisplay).SetControl(cboTenor, activeExpires, index)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the strike step, decimal places and allowed range for the selected tenor and
    ''' call/put side. It re-invokes itself on the tenor combo's thread when needed.
    ''' </summary>
    Private Sub UpdateStrike(ByRef price As FxBPricesInterfaces.IPrices, Optional productChanged As Boolean = False)
        If cboTenor.InvokeRequired Then
            If Not TopLevelControl Is Nothing Then
                TopLevelControl.Invoke(New dlgUpdateStrike(AddressOf UpdateStrike), price)
            Else
                cboTenor.Invoke(New dlgUpdateStrike(AddressOf UpdateStrike), price)
            End If
        Else
            Dim strDate As String
            Dim callPut As fxbOptionType
            ' The selected tenor may be a plain date or a PTListItem of ExpiryDisplay; for the
            ' latter, its tenor field is used.
            If IsDate(GetSelectedCboItem(cboTenor)) Then
                strDate = GetSelectedCboItem(cboTenor).ToString
            Else
                strDate = CType(GetSelectedCboItem(cboTenor), PTListItem(Of ExpiryDisplay)).valueObject.tenor
            End If

            ' With no tenor, the strike settings are left as they are.
            If strDate = "" Then
                Exit Sub
            End If

            If RadioButtonCall.Checked Then
                callPut = fxbOptionType.fxboCall
            Else
                callPut = fxbOptionType.fxboPut
            End If

            Dim cp As FxBPricesInterfaces.ICompanyPrices = mApplication.GetCurrentPrice(product)
            ' The quote row is built from the tenor, current price and server time, and supplies
            ' the strike step and the first and last usable rows.
            mOptionQuoteRow.Initialize(strDate, cp, mApplication.GetServerTime())
            NumericUpDownStrike.Increment = mOptionQuoteRow.strikeIncrement
            NumericUpDownStrike.DecimalPlaces = Models.Application.ApplicationModel.GetSymbolDecimalPlaces(price.Symbol)

            ' Close orders accept any strike from 0 to mMAX_VALUE and get no range tooltip.
            If mOperation = PTOrderOperationType.PTOrderOperationClose Then
                NumericUpDownStrike.Maximum = mMAX_VALUE 'set new max value
                NumericUpDownStrike.Minimum = 0
                ToolTip.SetToolTip(Me.NumericUpDownStrike, "")
            Else
                Dim optionQuoteRng As FxBPricesInterfaces.IOptionQuoteRange = PricesDataProvider.CurrentOptionQuoteRange(callPut, strDate, cp)
                ' The quote range is indexed one above the row numbers; if firstRow is 3, the
                ' quote at index 4 is read.
                Dim firstOptionQuote As FxBPricesInterfaces.IOptionQuote = optionQuoteRng(mOptionQuoteRow.firstRow + 1)
                Dim lastOptionQuote As FxBPricesInterfaces.IOptionQuote = optionQuoteRng(mOptionQuoteRow.lastRow + 1)
                Dim minStrike As Decimal = firstOptionQuote.StrikePrice
                Dim maxStrike As Decimal = lastOptionQuote.StrikePrice
                Dim toolTipText As String = mStrings.GetValue("ttip.flex.strikes.allowed")

                ' A product change jumps to the at-the-money strike. Otherwise the strike snaps
                ' down onto the grid above minStrike. Example: minStrike 1.1000, step 0.0050,
                ' value 1.1123 gives a difference of 0.0123 and a remainder of 0.0023. That is
                ' floor(2.46) = 2 ticks, so the new value is 1.1100.
                If (productChanged) Then
                    NumericUpDownStrike.Value = optionQuoteRng(optionQuoteRng.AtTheMoneyIndex).StrikePrice
                Else
                    Dim tickDiff As Decimal = NumericUpDownStrike.Value - minStrike
                    If (tickDiff Mod NumericUpDownStrike.Increment) <> 0 Then
                        Dim ticks As Integer = Math.Floor(tickDiff / NumericUpDownStrike.Increment)
                        NumericUpDownStrike.Value = minStrike + (ticks * NumericUpDownStrike.Increment)
                    End If
                End If

                ' ANY_STRIKE_PRICE_VALID (default 0) is a quantity threshold. At 0 or below, or
                ' with quantity under it, the strike is bounded to the quoted range and the
                ' tooltip shows that range. Otherwise any strike is allowed. Example: threshold
                ' 1,000,000 and quantity 500,000 gives the bounded range.
                Dim anyStrikeValid As Integer = GetIntConfigurationValue(mDefaultPerson, "PRODUCT_SETTINGS", "ANY_STRIKE_PRICE_VALID", 0)
                ' Group order forms keep their existing mMinSize instead of recomputing it from
                ' this form's size box.
                If (Not mIsGroupOrderForm) Then
                    mMinSize = GetTotalQuantity()
                End If

                If (anyStrikeValid <= 0 OrElse mMinSize < anyStrikeValid) Then
                    NumericUpDownStrike.Minimum = minStrike
                    NumericUpDownStrike.Maximum = maxStrike
                    toolTipText = Format.FormatPrice(minStrike, Me.product, False) & " -> " & Format.FormatPrice(maxStrike, Me.product, False)
                Else
                    NumericUpDownStrike.Minimum = 0
                    NumericUpDownStrike.Maximum = mMAX_VALUE
                End If
                ToolTip.SetToolTip(Me.NumericUpDownStrike, String.Format("[{0}]", toolTipText))
            End If

            ' The price box follows the strike's decimal places.
            SetLimitIncrement(NumericUpDownStrike.DecimalPlaces, NumericUpDownLimit)
        End If
    End Sub

    Private Function GetContractSize(accountNumber As String) As Long
        Return ProTrader.Main.Main.ptApplication.GetContractSize(accountNumber, Me.product)
    End Function

    ''' <summary>
    ''' Uses the form's open position and the size box value as the lot count.
    ''' </summary>
    Private Function GetTotalQuantity() As Long
        Return GetTotalQuantityForPosition(mOpenPosition, NumericUpDownSize.Value)
    End Function
    Private Function GetTotalQuantityForPosition(ByRef openPos As IBTOpenPosition, ByVal lotSize As Long) As Long
        Return GetTotalQuantityForPosition(mAccountManager.SelectedPerson, openPos, lotSize)
    End Function

    ''' <summary>
    ''' Returns -1 when no size can be found. Close operations multiply the open position's contract
    ''' size by the lot count. Positions flagged isClose reload the live position from its account
    ''' by position number. All others use the account and product contract size, where a negative
    ''' result leaves -1. Example: contract size 100,000 with 3 lots gives 300,000.
    ''' </summary>
    Protected Function GetTotalQuantityForPosition(accountNumber As String, ByRef openPos As IBTOpenPosition, ByVal lotSize As Long) As Long
        Dim totalQty As Long = -1

        If mOperation = PTOrderOperationType.PTOrderOperationClose AndAlso Not openPos Is Nothing Then
            totalQty = (CLng(openPos.ContractSize) * lotSize)
        ElseIf Not openPos Is Nothing AndAlso openPos.isClose Then
            Try
                totalQty = (CLng(mApplication.bridgeTrader.Accounts.GetAccount(openPos.AccountNumber).OpenPositionByPositionNumber(openPos.PositionNumber).ContractSize) * lotSize)

            Catch ex As Exception
                ' A failed position lookup is logged and the result stays -1.
                ApplicationModel.AppMsgBox.DebugMsg(ex, "GetTotalQuantityForPosition")
            End Try
        Else
            Dim tmpQty As Long = GetContractSize(accountNumber)
            If tmpQty >= 0 Then
                totalQty = tmpQty * lotSize
            End If
        End If

        Return totalQty
    End Function


End Class
End Namespace
