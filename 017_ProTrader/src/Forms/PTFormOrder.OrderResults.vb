' Turns the outcome of a placed order into on-screen feedback, and keeps the order form's layout
' and option lists in step with user input. The place-order status handler works out side,
' quantity and requested price from the submitted orders and passes them to CheckForPriceAlerts.
' UpdateWithProcessOrderFormResults takes the same three values, writes a localized status line
' from the order results and always ends with ResetForm. Shared fields such as mOperation,
' mOpenPosition, mOrderType and mIsGroupOrderForm steer both paths, and a successful close can
' clear mOpenPosition. The remaining members relabel the buy and sell buttons from the limit
' value, grow or shrink the contingent section and resize the host window, and fill time-in-force
' combos from the server's allowed position types.
Imports BridgeTraderInterfaces
Imports System.Linq
Imports System.Collections.Generic

Imports ProTrader.Base
Imports FxBPricesInterfaces
Imports PTStrings
Imports ProTrader.Custom
Imports EvtaTro.Tools.Common.UI.DevEx
Imports EvtaTro.Tools.RiskManager.Model.Interfaces
Imports Models
Imports EvtaTro.Tools.StrategyOptimizer.UI.DevEx

Namespace Forms

    Partial Public Class PTFormOrder
        Inherits PTFormPrices
        Implements IOrderForm


#Region " Variables "
        ''' <summary>
        ''' Gap in pixels that CheckBoxContingent_Click adds after the group box, after the button
        ''' row, after the commission labels and before the account panel when it recomputes the
        ''' vertical layout.
        ''' </summary>
        Private Const ControlVerticalMargin As Integer = 10
#End Region

#Region " Form Controls "

#Region " Property Set Controls "

#End Region

#End Region

#Region " Delegates "
        ''' <summary>
        ''' Delegate types whose signatures match form methods; GetSelectedCboItemDelegate, for
        ''' instance, has the same signature as GetSelectedCboItem below.
        ''' </summary>
        Private Delegate Sub dlgButtonEnabled(ByVal IsEnabled As Boolean, ByRef btn As Button)
        Private Delegate Sub dlgSetNumericUpDownSizeCtrl(ByRef openPosition As BridgeTraderInterfaces.IBTOpenPosition)
        Private Delegate Sub dlgSetStatus(ByVal text As String)
        Private Delegate Sub dlgUpdateStrike(ByRef price As FxBPricesInterfaces.IPrices)
        Private Delegate Sub UpdateExpiryDelegate()
        Private Delegate Sub UpdateBuyTextDelegate(ByVal buyText As String)
        Private Delegate Sub UpdateSellTextDelegate(ByVal sellText As String)
        Private Delegate Sub clearComboExpiryDelegate()
        Private Delegate Function GetSelectedCboItemDelegate(ByRef cbo As ComboBox) As Object
        '***order form delegates***
#End Region

#Region " User-defined functions "

#Region " Order "

        ''' <summary>
        ''' Builds the status text for a finished order and restores form state. A single-order form
        ''' walks mOrder.mOrderResults. A Nothing entry or a failed result writes its message and
        ''' returns at once, so later results are not examined. Successes each overwrite the status,
        ''' so the last success is what stays shown. A group form hands the results to
        ''' UpdateGroupOrderGrid instead.
        ''' </summary>
        Private Sub UpdateWithProcessOrderFormResults(ByVal buyOrSell As BridgeTraderBuyIndicator,
            ByVal orderQty As Long, ByVal reqPrice As Double)

            Try

                ' statusMsg stays empty for Cash orders, so their status ends with the transaction
                ' number.
                Dim statusMsg As String = ""
                Dim notProcessedMsg As String = ""
                Dim totalStatusMsg As String = ""
                Dim strOrderResult As String

                'Returns whether one of the Order Results passed status as "processed"
                Dim anyProcessed As Boolean

                'Get the order result and status message
                If Not mIsGroupOrderForm Then
                    For Each orderResult As IOrderResult In mOrder.mOrderResults


                        ' A Nothing result leaves mOpenPosition and mOperation untouched and skips
                        ' the open-mode reset below, though the Finally block still runs
                        ' ResetForm.
                        If IsNothing(orderResult) Then
                            SetStatus(mStrings.GetValue("error.unknown.order.result"))
                            Return
                        ElseIf orderResult.SuccessCode = BridgeTraderSuccessCodeIndicator.Success Then
                            ' A successful result can still be a cancellation; only the
                            ' non-cancelled branch can clear the open position.
                            If orderResult.ProcessIndicator = BridgeTraderProcessIndicator.Cancelled Then
                                totalStatusMsg = mStrings.GetValue("status.order.sucess.cancelled")
                            Else
                                totalStatusMsg = mStrings.GetValue("status.order.sucess.processed")

                                ' Only a close of the full position quantity forgets
                                ' mOpenPosition; closing 5 of 10 keeps it, so a later close still
                                ' refers to the same position.
                                If mOpenPosition IsNot Nothing AndAlso mOpenPosition.Quantity = orderQty And mOperation = PTOrderOperationType.OpenCloseOperationClose Then
                                    mOpenPosition = Nothing
                                End If
                            End If

                            ' Non-cash orders other than position close show the requested price.
                            ' PositionClose shows the settled price from the result. Cash adds no
                            ' price text. Prices are formatted for the current product.
                            If mOrderType <> BridgeTraderOrderType.Cash AndAlso
                                mOrderType <> BridgeTraderOrderType.PositionClose Then
                                statusMsg = mStrings.GetValue("lbl.order.form.requested") & " " &
                                    mStrings.GetValue("lbl.at.symbol") & " " & Utilities.Format.FormatPrice(reqPrice, product, False)
                            ElseIf mOrderType <> BridgeTraderOrderType.Cash Then
                                statusMsg = mStrings.GetValue("lbl.order.form.filled") & " " &
                                    mStrings.GetValue("lbl.at.symbol") & " " & Utilities.Format.FormatPrice(orderResult.SettledPrice, product, False)
                            End If

                            ' The resulting text has the form: success text, the transaction
                            ' number in parentheses, then the price text.
                            SetStatus(totalStatusMsg & " (" & orderResult.TransactionNumber.ToString & ") " & statusMsg)

                        Else
                            ' The {0} placeholder is filled with notProcessedMsg by the
                            ' String.Format below; only UserAccountDisabledTrading swaps the
                            ' template, so that reason appears without the failed prefix.
                            strOrderResult = mStrings.GetValue("error.order.failed") & " ({0})"
                            ' Branches are tested in order, so TradingOff and InvalidOrderPrice
                            ' win over a Filled or UnmatchedInvoice process indicator, and those
                            ' indicators win over MinimunTickSizeUpdate.
                            If orderResult.SuccessCode = BridgeTraderSuccessCodeIndicator.TradingOff Then
                                notProcessedMsg = mStrings.GetValue("error.trading.is.disabled")
                            ElseIf orderResult.SuccessCode = BridgeTraderSuccessCodeIndicator.InvalidOrderPrice Then
                                'this will occur if Trighger was accidentally turned on for Stop or Limit.
                                'Error message confusing; so print a more meaningful message.
                                If mOrderType <> BridgeTraderOrderType.Cash Then
                                    ' Besides choosing the message, non-cash orders pass the
                                    ' result's settled price, the side, NumericUpDownLimit and the
                                    ' current operation to ValidStopLimit.
                                    notProcessedMsg = mStrings.GetValue("error.invalid.stop.limit.price")
                                    'it is necessary to alter the value of limit and change Trigger to complety alter Teorethical fill price got by mOrder
                                    'to eliminate trigger mistake that is ownly visual error;
                                    ValidStopLimit(mOrderType, buyOrSell = BridgeTraderBuyIndicator.Buy, orderResult.SettledPrice, NumericUpDownLimit, mOperation, True)

                                Else
                                    notProcessedMsg = mStrings.GetValue("error.invalid.price")
                                End If
                            ElseIf orderResult.ProcessIndicator = BridgeTraderProcessIndicator.Filled Then
                                ' On a failed result, a Filled process indicator is reported as a
                                ' cancel of a pending order that had already filled.
                                notProcessedMsg = mStrings.GetValue("error.cannot.cancel.pending.already.filled")
                            ElseIf orderResult.ProcessIndicator = BridgeTraderProcessIndicator.UnmatchedInvoice Then
                                notProcessedMsg = mStrings.GetValue("error.cannot.place.unmatched.cash.transaction")
                            ElseIf orderResult.SuccessCode = BridgeTraderSuccessCodeIndicator.MinimunTickSizeUpdate Then
                                notProcessedMsg = mStrings.GetValue("error.settings.updated")
                            Else

                                'Removing the code depending on the SuccessCode returns. This is because
                                'the additional code can be attached to the end of the message rather than changing 
                                'the behavior of the application based on the code to present the error message
                                notProcessedMsg = PTOrder.ResultToString(CType(orderResult.SuccessCode, PTOrder.PTActivitySuccessEnum), mStrings)
                                ' The generic text comes from PTOrder.ResultToString after casting
                                ' the success code to PTActivitySuccessEnum; for a disabled
                                ' account that text is shown on its own.
                                If orderResult.SuccessCode = BridgeTraderSuccessCodeIndicator.UserAccountDisabledTrading Then
                                    strOrderResult = "{0}"
                                End If
                            End If

                            ' Example: a template of the failed text plus " ({0})" and a
                            ' trading-disabled reason give the failed text followed by the reason
                            ' in parentheses.
                            totalStatusMsg = String.Format(strOrderResult, notProcessedMsg)

                            SetStatus(totalStatusMsg)

                            ' Returning here skips the open-mode reset, so after a failure the
                            ' size field and radio buttons keep their values; ResetForm still runs
                            ' in Finally.
                            Return

                        End If
                    Next
                Else
                    ' Group forms clear this flag before the grid update.
                    mEnableBuySellButtons = False
                    ' UpdateGroupOrderGrid reports whether any result was processed; the base
                    ' version returns False, so without an override a group close never clears
                    ' mOpenPosition.
                    anyProcessed = UpdateGroupOrderGrid(mOrder, buyOrSell)
                    If (mOperation = PTOrderOperationType.OpenCloseOperationClose Or mOperation = PTOrderOperationType.OpenCloseOperationRevClose) And
                        anyProcessed = True Then
                        mOpenPosition = Nothing
                    End If
                End If

                ' Any operation other than close or reverse close puts the form back into open
                ' mode and re-enables the Call, Put and Cash radio buttons from the current user's
                ' trading permissions.
                If (mOperation <> PTOrderOperationType.OpenCloseOperationClose And mOperation <> PTOrderOperationType.OpenCloseOperationRevClose) Then
                    mOperation = PTOrderOperationType.OpenCloseOperationOpen

                    RadioButtonCall.Enabled = Base.PTUser.currentUser.AllowOptionTrading
                    RadioButtonPut.Enabled = Base.PTUser.currentUser.AllowOptionTrading
                    RadioButtonCash.Enabled = Base.PTUser.currentUser.AllowCashTrading
                    If Not mIsGroupOrderForm Then
                        ' Single-order forms reset the size to the account's default order size;
                        ' group forms are not touched here.
                        NumericUpDownSize.Value = mUserAcc.tradingDefaults.orderSize
                    End If
                End If

            Finally
                ' Runs on every exit path, including the early returns inside the loop and any
                ' exception raised above.
                ResetForm()
            End Try
        End Sub

        ''' <summary>
        ''' Hook for group order forms that returns whether any order result counted as processed;
        ''' the base does nothing and returns False.
        ''' </summary>
        Protected Overridable Function UpdateGroupOrderGrid(ByRef objOrder As PTOrder, ByVal buyOrSell As BridgeTraderInterfaces.BridgeTraderBuyIndicator) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Handles the place-order status event. With no exception message it derives side,
        ''' quantity and price from e.Orders and forwards them to CheckForPriceAlerts. A non-empty
        ''' message, or an exception while deriving, goes to AlertException. ResetForm runs here
        ''' only when a reverse close turns out to be a cancel, which doResetForm records before the
        ''' early Return so Finally can act on it.
        ''' </summary>
        Private Sub mOrder_BTLPlaceOrderStatus(ByVal sender As Object, ByVal e As PTOrder.BTLPlaceOrderStatusEventArgs) Handles mOrder.BTLPlaceOrderStatus
            Dim doResetForm As Boolean = False
            Try
                If String.IsNullOrEmpty(e.ExceptionMessage) Then
                    Try
                        ' Starts as Buy; it becomes Sell when the position being closed is a buy,
                        ' and a single open order replaces it with its own indicator.
                        Dim buyOrSell As BridgeTraderBuyIndicator = BridgeTraderBuyIndicator.Buy
                        Dim orderQty As Long
                        Dim reqPrice As Double

                        ' In reverse-close mode, a single cancel or a group close that
                        ' PTOrder.IsGroupCancel reports as a cancel ends here with a form reset
                        ' and no alert check.
                        If mOperation = PTOrderOperationType.OpenCloseOperationRevClose Then
                            If e.Orders.Count = 1 AndAlso TypeOf e.Orders(0) Is IOrderCancel Then
                                doResetForm = True
                                Return
                            ElseIf TypeOf e.Orders Is IOrdersGroupClose AndAlso PTOrder.IsGroupCancel(CType(e.Orders, IOrdersGroupClose)) Then
                                doResetForm = True
                                Return
                            ElseIf Not (mOpenPosition Is Nothing) AndAlso mOpenPosition.isClose Then
                                ' The side comes from the account's current copy of the position,
                                ' looked up by position number; if the account no longer holds it,
                                ' the side stays Buy.
                                Dim oOpenPosition As IBTOpenPosition = mAccount.OpenPositionByPositionNumber(mOpenPosition.PositionNumber)
                                If Not (oOpenPosition Is Nothing) Then
                                    If oOpenPosition.isBuy() Then
                                        buyOrSell = BridgeTraderBuyIndicator.Sell
                                    End If
                                End If
                            End If
                            ' Every reverse-close path that reaches this line forgets the open
                            ' position, whatever the side.
                            mOpenPosition = Nothing
                        ElseIf Not mOpenPosition Is Nothing AndAlso mOpenPosition.isBuy Then
                            ' Closing a held buy position is a sell.
                            buyOrSell = BridgeTraderBuyIndicator.Sell
                        End If

                        ' Only a one-order batch supplies quantity and price; with several orders
                        ' or other order kinds, orderQty and reqPrice stay 0.
                        If e.Orders.Count = 1 AndAlso TypeOf e.Orders(0) Is IOrderOpen Then
                            Dim oOrderOpen As IOrderOpen = CType(e.Orders(0), IOrderOpen)
                            buyOrSell = oOrderOpen.BuyIndicator
                            orderQty = oOrderOpen.Quantity
                            ' A missing requested price becomes 0 through GetValueOrDefault.
                            reqPrice = oOrderOpen.RequestedPrice.GetValueOrDefault()
                        ElseIf e.Orders.Count = 1 AndAlso TypeOf e.Orders(0) Is IOrderClose Then
                            Dim oOrderClose As IOrderClose = CType(e.Orders(0), IOrderClose)
                            orderQty = CLng(oOrderClose.Quantity)
                            reqPrice = oOrderClose.RequestedPrice.GetValueOrDefault()
                        End If


                        ' CheckForPriceAlerts receives the whole order collection along with the
                        ' derived values.
                        CheckForPriceAlerts(e.Orders, buyOrSell, orderQty, reqPrice)

                    Catch ex As Exception
                        AlertException(ex)
                    End Try
                Else
                    ' The server's message is wrapped in a new Exception so it takes the same
                    ' alert path as local errors.
                    AlertException(New Exception(e.ExceptionMessage))
                End If
            Finally
                ' doResetForm is set only before the two cancel returns, so ordinary results are
                ' not reset here.
                If doResetForm Then
                    ResetForm()
                End If
            End Try
        End Sub

        Protected Overridable Sub SaveSizeValues()

        End Sub

        ''' <summary>
        ''' The base version returns Nothing, not an empty list.
        ''' </summary>
        Protected Overridable Function GetOrderInputs(ByVal bUsePositionNumber As Boolean, ByVal dblRequestedPrice As Double, ByVal strSymbol As String) As List(Of PTOrder.orderInputs)
            Return Nothing
        End Function

        ''' <summary>
        ''' Reports False unless a subclass overrides it.
        ''' </summary>
        Protected Overridable Function ValidateGroupOrderQty() As Boolean
            Return False
        End Function

#End Region

        ''' <summary>
        ''' Keeps the buy and sell captions in step with the limit price for Stop and Limit orders;
        ''' other types, or no selected type, leave the captions as they are. Each caption is the
        ''' localized action text, a CR LF line break, then mAtSymbol, two spaces and the value. For
        ''' example, 1.2345 puts mAtSymbol and "1.2345" on the second line, formatted by CStr in the
        ''' current culture.
        ''' </summary>
        Private Sub NumericUpDownLimit_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDownLimit.ValueChanged
            If Not cboOrderType.SelectedItem Is Nothing Then
                Dim orderType As BridgeTraderOrderType = CType(cboOrderType.SelectedItem,
                                                                       Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject
                Select Case orderType
                    Case BridgeTraderInterfaces.BridgeTraderOrderType.Stop
                        ButtonSell.Text = mStrings.GetValue("button.sell.stop") & Chr(13) & Chr(10) & _
                                                           mAtSymbol & "  " & CStr(NumericUpDownLimit.Value)
                        ButtonBuy.Text = mStrings.GetValue("button.buy.stop") & Chr(13) & Chr(10) & _
                                                           mAtSymbol & "  " & CStr(NumericUpDownLimit.Value)
                    Case BridgeTraderInterfaces.BridgeTraderOrderType.Limit
                        ButtonSell.Text = mStrings.GetValue("button.sell.limit") & Chr(13) & Chr(10) & _
                                                           mAtSymbol & "  " & CStr(NumericUpDownLimit.Value)
                        ButtonBuy.Text = mStrings.GetValue("button.buy.limit") & Chr(13) & Chr(10) & _
                                                           mAtSymbol & "  " & CStr(NumericUpDownLimit.Value)
                End Select
            End If
        End Sub

        Private Sub NumericUpDownLimit_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles NumericUpDownLimit.Validated
            ' Reuses the ValueChanged handler, so a validated value rebuilds the captions in the
            ' same way.
            NumericUpDownLimit_ValueChanged(sender, e)
        End Sub

        ''' <summary>
        ''' Shows or hides the contingent stop and limit section by changing GroupBoxType's height
        ''' by 90 pixels. It then stacks the buttons, commission labels and status label below it
        ''' and resizes the window to fit. Example: a group box at top 20 with height 200, buttons
        ''' 40, labels 15 and status 20 give ButtonTop 230, then 280, then 305, and HeightPanel 325
        ''' without the account panel.
        ''' </summary>
        Protected Overridable Sub CheckBoxContingent_Click(ByVal sender As Object, ByVal e As EventArgs) _
                Handles CheckBoxContingent.Click
            Dim ButtonTop As Int32
            Dim HeightPanel As Int32

            If CheckBoxContingent.Checked Then
                ' The +90 here and the -90 below must stay equal so toggling returns the group box
                ' to its original height; checking also ticks both contingent boxes and fills
                ' their prices.
                GroupBoxType.Height += 90
                CheckBoxContingentStop.Checked = True
                CheckBoxContingentLimit.Checked = True
                FillNumericUpDownContingent()
            Else
                GroupBoxType.Height -= 90
                CheckBoxContingentStop.Checked = False
                CheckBoxContingentLimit.Checked = False
            End If

            ButtonTop = GroupBoxType.Top + _
                GroupBoxType.Height + _
                ControlVerticalMargin
            ButtonSell.Top = ButtonTop
            ButtonBuy.Top = ButtonTop
            ButtonDismiss.Top = ButtonTop
            ' The tallest of the three buttons sets where the next row starts.
            ButtonTop += Math.Max(ButtonDismiss.Height, Math.Max(ButtonSell.Height, ButtonBuy.Height)) + ControlVerticalMargin

            'SET COMMISSION LABELS VERTICAL POSITION
            If LabelCommissionSell.Visible OrElse LabelCommissionBuy.Visible Then
                LabelCommissionSell.Top = ButtonTop
                LabelCommissionBuy.Top = ButtonTop

                ButtonTop += Math.Max(LabelCommissionSell.Height, LabelCommissionBuy.Height) + ControlVerticalMargin
            End If

            ' The status label adds its height only when visible; a hidden label adds 0.
            Dim labelVerticalHeight = 0
            If LabelStatus.Visible Then
                labelVerticalHeight = LabelStatus.Height
            End If

            If PanelAccount.Visible Then
                ' A visible account panel adds its height plus one margin.
                HeightPanel = PanelAccount.Height + ControlVerticalMargin + ButtonTop + labelVerticalHeight
            Else
                HeightPanel = ButtonTop + labelVerticalHeight
            End If

            ' A docked form sizes its floating host window, and only when it floats and has a tab
            ' strip. Otherwise the form's own client height is set to HeightPanel, which includes
            ' the status label and account panel.
            If Not IsNothing(Me.Tag) AndAlso TypeOf Me.Tag Is FormSettings Then
                Dim setting As FormSettings = CType(Me.Tag, FormSettings)
                If Not (setting.AssociatedDockWindow Is Nothing) AndAlso Not setting.AssociatedDockWindow.FloatingParent Is Nothing AndAlso Not CType(setting.AssociatedDockWindow, Telerik.WinControls.UI.TabPanel).TabStrip Is Nothing Then
                    ' Only the floating host's height changes; its width is kept.
                    setting.AssociatedDockWindow.FloatingParent.ClientSize = New Size(setting.AssociatedDockWindow.FloatingParent.ClientSize.Width, HeightPanel)
                End If
            Else
                Me.ClientSize = New Size(Me.ClientSize.Width, HeightPanel)
            End If
        End Sub

        ''' <summary>
        ''' Fills a time-in-force combo for a stop, limit or position-close order from the
        ''' ALLOW_POSITION_TYPES string in PRODUCT_SETTINGS for the current user. An entry is added
        ''' when that string contains the numeric code of the matching position-ext value, found by
        ''' a plain substring search. Entries are added in a fixed order: market first for position
        ''' close, then good until cancel, end of day and good to week.
        ''' </summary>
        Private Sub FillExtCombos(ByVal orderType As BridgeTraderOrderType,
                                  ByRef ordTypeControl As ComboBox)

            Dim strGood_until_Cancel As String = mStrings.GetValue("lbl.order.good.until.cancel")
            Dim strEnd_of_Day As String = mStrings.GetValue("lbl.order.end.of.day")
            Dim strGood_to_week As String = mStrings.GetValue("lbl.order.good.to.week")
            Dim strMarket As String = mStrings.GetValue("lbl.order.market")

            ' With no product set, the combo is left as it was.
            If Not String.IsNullOrEmpty(product) Then
                Dim OrdTypes As New List(Of Models.PTListItem(Of BridgeTraderTimeInForce))
                With OrdTypes

                    'need to fill the control with
                    'info get from BTL for that symbol.
                    'If there is more than one ext order tipe, pick the first one available.
                    'otherwise return the items availabe for that symbol and trades type
                    'since we only know the trade type on Runtime we also need to get the available sub types 
                    'and verify that they are available on BTL for that symbol.
                    'Easier to just get the global value and if the one we want is not present the return.

                    Dim PositionExt As String = Main.Main.ptApplication.bridgeTrader.RemotingClient.Configuration().GetConfigurationString(CInt(Main.Main.ptApplication.bridgeTrader.UserID), "", "PRODUCT_SETTINGS", "ALLOW_POSITION_TYPES", "")
                    If orderType = BridgeTraderOrderType.Stop Then
                        If PositionExt.Contains(CStr(CInt(BridgeTraderPositionExt.Buystop))) Then
                            .Add(New Models.PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodUntilCancel, strGood_until_Cancel))
                        End If
                        If PositionExt.Contains(CStr(CInt(BridgeTraderPositionExt.Buystop_Endday))) Then
                            .Add(New Models.PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.EndOfDay, strEnd_of_Day))
                        End If
                        If PositionExt.Contains(CStr(CInt(BridgeTraderPositionExt.Buystop_Goodtoweek))) Then
                            .Add(New Models.PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodToWeek, strGood_to_week))
                        End If

                    ElseIf orderType = BridgeTraderOrderType.Limit Then
                        If PositionExt.Contains(CStr(CInt(BridgeTraderPositionExt.Buylimit))) Then
                            .Add(New Models.PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodUntilCancel, strGood_until_Cancel))
                        End If
                        If PositionExt.Contains(CStr(CInt(BridgeTraderPositionExt.Buylimit_Endday))) Then
                            .Add(New Models.PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.EndOfDay, strEnd_of_Day))
                        End If
                        If PositionExt.Contains(CStr(CInt(BridgeTraderPositionExt.Buylimit_Goodtoweek))) Then
                            .Add(New Models.PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodToWeek, strGood_to_week))
                        End If
                    ElseIf orderType = BridgeTraderOrderType.PositionClose Then
                        If PositionExt.Contains(CStr(CInt(BridgeTraderPositionExt.Market))) Then
                            .Add(New Models.PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.Market, strMarket))
                        End If
                        If PositionExt.Contains(CStr(CInt(BridgeTraderPositionExt.CashGoodUntilCancel))) Then
                            .Add(New Models.PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodUntilCancel, strGood_until_Cancel))
                        End If
                        If PositionExt.Contains(CStr(CInt(BridgeTraderPositionExt.CashEndDay))) Then
                            .Add(New Models.PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.EndOfDay, strEnd_of_Day))
                        End If
                        If PositionExt.Contains(CStr(CInt(BridgeTraderPositionExt.CashGoodtoWeek))) Then
                            .Add(New Models.PTListItem(Of BridgeTraderTimeInForce)(BridgeTraderTimeInForce.GoodToWeek, strGood_to_week))
                        End If
                    End If
                End With

                ' Cash matches no branch above, so its list is empty and -1 clears the selection;
                ' other types select the first entry.
                Dim Idx As Integer = -1
                If orderType <> BridgeTraderOrderType.Cash Then
                    Idx = 0
                Else
                    'clear selection if cash
                End If
                Models.PTListItem(Of BridgeTraderTimeInForce).SetControl(ordTypeControl, OrdTypes, Idx)
            End If
        End Sub

        ''' <summary>
        ''' Sets the contingent stop and limit prices from one base price, then refills their
        ''' time-in-force combos. The base is the limit field for Stop or Limit orders, otherwise
        ''' the fill price shown for the selected side. Nothing happens without a selected order
        ''' type, and the prices are set only when a product is set and the contingent box is
        ''' checked.
        ''' </summary>
        Private Sub FillNumericUpDownContingent()
            If cboOrderType.Items.Count <> 0 AndAlso Not cboOrderType.SelectedItem Is Nothing Then
                Dim sellPriceAux As Double
                Dim buyPriceAux As Double
                Dim stopLimitValue As Double
                Dim fromAPI As Boolean
                Dim order As BridgeTraderOrderType = CType(cboOrderType.SelectedItem,
                                                                          Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject

                If (order = BridgeTraderOrderType.Stop Or order = BridgeTraderOrderType.Limit) Then
                    buyPriceAux = NumericUpDownLimit.Value
                Else
                    buyPriceAux = GetDisplayedFillPrice(IsBuy, fromAPI)
                End If

                If Not String.IsNullOrEmpty(product) And CheckBoxContingent.Checked Then
                    'StopLimit
                    stopLimitValue = GetStopLimitValue(buyPriceAux, product, BridgeTraderOrderType.Stop, PTOrderOperationType.OpenCloseOperationClose)
                    SetLimitIncrement(Models.Application.ApplicationModel.GetSymbolDecimalPlaces(product), NumericUpDownContStop)
                    NumericUpDownContStop.Value = CType(stopLimitValue, Decimal)

                    ' Both prices are computed from the same base as for a close operation, and
                    ' each field's increment follows the product's decimal places.
                    stopLimitValue = GetStopLimitValue(buyPriceAux, product, BridgeTraderOrderType.Limit, PTOrderOperationType.OpenCloseOperationClose)
                    SetLimitIncrement(Models.Application.ApplicationModel.GetSymbolDecimalPlaces(product), NumericUpDownContLimit)
                    NumericUpDownContLimit.Value = CType(stopLimitValue, Decimal)

                    FillExtCombos(BridgeTraderOrderType.Stop, cboOrderTypeContStopExt)
                    FillExtCombos(BridgeTraderOrderType.Limit, cboOrderTypeContLimitExt)
                End If
            End If
        End Sub

#Region " Form Events + Methods / Subs that deal with it "

        ''' <summary>
        ''' Returns the combo's current selection.
        ''' </summary>
        Private Function GetSelectedCboItem(ByRef cbo As ComboBox) As Object
            Return cbo.SelectedItem
        End Function

        ''' <summary>
        ''' A price configuration change refreshes the strikes through UpdateStrikesOnConfigChange.
        ''' </summary>
        Protected Overrides Sub PriceConfigChange()
            UpdateStrikesOnConfigChange()
        End Sub

        Protected Sub UpdateStrikesOnConfigChange()
            ' The flag is set before UpdatePrice is called with no price and both flags False, so
            ' that call can see it.
            mUpdateStrikeParam = True
            UpdatePrice(Nothing, False, False)
        End Sub
#End Region

#Region " Public methods "
        ''' <summary>
        ''' Opens this form in the main window's workspace, with the group-order workspace type for
        ''' group forms and the single-order type otherwise.
        ''' </summary>
        Private Sub DisplayForm() Implements IOrderForm.DisplayForm
            If mIsGroupOrderForm Then
                Main.Main.mainForm.OpenPTFormInWorkspace(Me, GetType(ProTrader.workspace.PTWorkspaceWinGroupOrder))
            Else
                Main.Main.mainForm.OpenPTFormInWorkspace(Me, GetType(ProTrader.workspace.PTWorkspaceWinOrder))
            End If
        End Sub
#End Region

#End Region

    End Class
End Namespace
