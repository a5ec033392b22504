' Validates the order-entry form and, once it passes, builds the order request and sends it as an
' open, a close, or a cancel followed by a resubmission. ValidOrder checks the account,
' commission, quantity, option strike range, fill price, order type and time in force, and the
' stop or limit prices of the main and contingent legs. On the way it sets mCommission, mFill,
' mOrderType and mTimeInForce, which GetOrderInputData and ProcessOrderForm read afterwards, so
' PlaceAnOrder depends on ValidOrder having run first. CheckForPriceAlerts and
' OnPriceChangeAlertConfirmResult handle a first result with success code 2 by offering to
' resubmit at the settled price.
Imports FxBPricesInterfaces
Imports FxBPricesInterfaces.FXBPricesExtensions
Imports BridgeTraderInterfaces
Imports Models
Imports ProTrader.Main


Namespace Forms
    Partial Public Class PTFormOrder
        Inherits PTFormPrices
        Implements Base.IOrderForm

#Region "Private variables"

#End Region

#Region "Form controls"

#End Region

#Region "Validation on user input"

        ''' <summary>
        ''' Checks user input to see if the buy/sell is valid, and if so returns the order data.
        ''' </summary>
        Protected Function ValidOrder(ByVal isAbuy As Boolean) As Boolean
            ' Only the strike range check fills strMesg, and that branch always returns, so later
            ' messages that pass strMesg get it unassigned.
            Dim strMesg As String = ""
            Dim blnIgnoreFill As Boolean
            ' dblLast holds the strike step taken from the price settings, not a traded price;
            ' dblLow and dblHigh become the bounds of the allowed strike range.
            Dim dblLast As Double
            Dim dblHigh As Double
            Dim dblLow As Double

            ' to ensure that the user selects an account
            If AccountSelector.Visible And AccountSelector.Enabled _
                AndAlso mAccountManager.SelectedPerson = "" Then
                ' The account is required only while the selector is both visible and enabled;
                ' group forms that hide it skip this check.
                mMsgBox.ErrorMsg("error.value.is.required")
                AccountSelector.Focus()
                Return False
            End If

            ' If the commission check box is checked then the value should be > 0 
            mCommission = -1
            ' mCommission was just set to -1, and that value stays when the box is hidden or
            ' unchecked; ProcessOrderForm passes whatever is left here to CloseOrder and
            ' OpenOrder.
            If CheckBoxCommission.Visible And CheckBoxCommission.Checked Then
                ' The trimmed text is written back to the box, so a value of spaces counts as
                ' empty and the user sees the cleaned value.
                TextBoxCommission.Text = TextBoxCommission.Text.Trim
                If TextBoxCommission.Text = "" Then
                    mMsgBox.ErrorMsg("error.value.is.required")
                    TextBoxCommission.Focus()
                    Return False
                End If

                ' unable to check if numeric input is number 
                If Not IsNumeric(TextBoxCommission.Text) Then
                    mMsgBox.ErrorMsg("error.invalid.value")
                    TextBoxCommission.Focus()
                    Return False
                End If

                ' Conversion happens only after IsNumeric accepts the text, so StrToDouble never
                ' sees non-numeric input here.
                mCommission = Utilities.StrToDouble(TextBoxCommission.Text)

                ' Negative values are rejected here and the configured ceiling is checked next;
                ' any value from zero up to maxCommission passes.
                If mCommission < 0 Then
                    mMsgBox.ErrorMsg("error.invalid.value")
                    TextBoxCommission.Focus()
                    Return False
                End If

                ' The ceiling comes from the application settings and is shown formatted in
                ' parentheses after the message. For example, with a maximum of 50, an entry of 60
                ' is refused.
                If mCommission > mApplication.maxCommission Then
                    mMsgBox.ErrorMsg("error.value.greater.than.max.allowed", " (" + Utilities.FormatNonPriceValue(mApplication.maxCommission) + ")")
                    TextBoxCommission.Focus()
                    Return False
                End If
            End If
            If Not mIsGroupOrderForm Then
                ' A size of zero always fails. QuantityLimit caps the size only when it is above
                ' zero. With a limit of 100, a size of 150 is refused; with a limit of 0, any
                ' nonzero size passes.
                If NumericUpDownSize.Value = 0 Or (mApplication.QuantityLimit > 0 And NumericUpDownSize.Value > mApplication.QuantityLimit) Then
                    ' invalid quantity
                    mMsgBox.ErrorMsg("error.invalid.quantity")
                    NumericUpDownSize.Focus()
                    Return False
                End If
            Else
                ' Group forms hand the size check to ValidateGroupOrderQty but show the same
                ' message and focus as single forms.
                If Not ValidateGroupOrderQty() Then
                    ' invalid quantity
                    mMsgBox.ErrorMsg("error.invalid.quantity")
                    NumericUpDownSize.Focus()
                    Return False
                End If
            End If

            ' Validations for close order
            ' The size will be automatically checked against the position size if close out all is enabled.
            If mOperation = PTOrderOperationType.Close AndAlso NumericUpDownSize.Value > mOpenPosition.Quantity Then
                ' A close cannot exceed the open position. With 5 open, a size of 6 is refused
                ' here.
                mMsgBox.ErrorMsg("error.invalid.quantity")
                NumericUpDownSize.Focus()
                Return False
            End If

            ' mFill snapshots the displayed fill price. It feeds the zero-price checks below, is
            ' the reference for ValidStopLimit, and becomes the requested price of market orders
            ' in GetOrderInputData.
            mFill = GetDisplayedFillPrice(isAbuy, blnIgnoreFill)


            ' The person number is used only to look up per-person configuration for the strike
            ' range exemption.
            Dim strPerson As String
            Dim iPersonnumber As Integer
            ' Group forms have no single selected account, so they use the logged-in user ID
            ' instead.
            If mIsGroupOrderForm Then
                strPerson = ProTrader.Main.Main.ptApplication.bridgeTrader.UserID
            Else
                strPerson = mAccountManager.SelectedPerson
            End If
            ' A selection that is not an integer also falls back to the logged-in user ID.
            If Not Integer.TryParse(strPerson, iPersonnumber) Then
                iPersonnumber = CInt(ProTrader.Main.Main.ptApplication.bridgeTrader.UserID)
            End If
            ' With the default of 0, no order size qualifies for the exemption, so the strike
            ' range check always applies.
            Dim anyStrikePriceValidSize As Integer = GetIntConfigurationValue(iPersonnumber, "PRODUCT_SETTINGS", "ANY_STRIKE_PRICE_VALID", 0)
            Dim anyStrikePriceValid As Boolean = False
            ' Single forms refresh mMinSize from GetTotalQuantity. Group forms compare against the
            ' value mMinSize already holds.
            If Not mIsGroupOrderForm Then
                mMinSize = GetTotalQuantity()
            End If
            ' Example: a setting of 10 with a total size of 12 skips the strike range check, while
            ' a size of 8 does not.
            If anyStrikePriceValidSize > 0 AndAlso mMinSize >= anyStrikePriceValidSize Then
                anyStrikePriceValid = True
            End If
            ' Only option orders that are not closes and not exempted by size have their strike
            ' checked against the 60-level window built below.
            If Not anyStrikePriceValid And IsOption = True _
                        And mOperation <> PTOrderOperationType.Close Then


                Dim cp As FxBPricesInterfaces.ICompanyPrices = mApplication.GetCurrentPrice(product)

                ' The tenor of the selected expiry picks which price settings supply the strike
                ' step.
                Dim TS As String = CType(cboTenor.SelectedItem, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor

                Dim currentPricesSeting = mApplication.GetCurrentPricesSettings(cp, TS)

                dblLast = currentPricesSeting.SettingsData(SettingValueTypes.SettingDataValues_DEFAULTSTRIKE)

                ' The low price is rounded to the nearest multiple of the strike step. With a low
                ' of 1.2345 and a step of 0.005, 1.2345/0.005 = 246.9, which rounds to 247, giving
                ' 1.235.
                dblLow = CInt(Math.Round(cp.Prices.PriceData(PriceValueTypes.PriceDataValues_LOW) / dblLast, 0)) * dblLast

                ' Puts start 39 steps below the rounded low and calls start 19 steps below it.
                ' Continuing the example, a put's low is 1.235 - 0.200 + 0.005 = 1.040, and a
                ' call's low is 1.235 - 0.100 + 0.005 = 1.140.
                If RadioButtonPut.Checked Then
                    dblLow = dblLow - (20 * 2) * dblLast + dblLast
                Else
                    dblLow = dblLow - 20 * dblLast + dblLast
                End If

                ' The high is 59 steps above the low, giving 60 allowed levels including both
                ' ends. In the example, a call's high is 1.140 + 0.295 = 1.435.
                dblHigh = dblLow + 59 * dblLast

                'check whether the strike price is valid
                If CType(Math.Round(NumericUpDownStrike.Value, 4), Double) < Math.Round(dblLow, 4) _
                  Or CType(Math.Round(NumericUpDownStrike.Value, 4), Double) > Math.Round(dblHigh, 4) Then

                    ' Both sides are rounded to 4 decimals so floating-point noise does not reject
                    ' a strike on the boundary. The message names whichever bound was crossed.
                    If CType(Math.Round(NumericUpDownStrike.Value, 4), Double) < Math.Round(dblLow, 4) Then
                        strMesg = mStrings.GetValue("lbl.minimum") + " " + Utilities.FormatPrice(dblLow, product)
                    Else
                        strMesg = mStrings.GetValue("lbl.maximum") + " " + Utilities.FormatPrice(dblHigh, product)
                    End If
                    mMsgBox.ErrorMsg("error.invalid.strike", strMesg)
                    NumericUpDownStrike.Focus()
                    Return False
                End If
            End If


            ' the price should not be zero and the stops and limits should not expire
            If mFill = 0 And blnIgnoreFill And mOperation <> PTOrderOperationType.Close Then
                ' A zero fill on a non-close order where GetDisplayedFillPrice set the ignore flag
                ' reuses the invalid-strike message key and focuses the strike box.
                mMsgBox.ErrorMsg("error.invalid.strike", strMesg)
                NumericUpDownStrike.Focus()
                Return False
            ElseIf mFill = 0 And RadioButtonCash.Checked Then
                ' Cash orders with no fill price stop here with a general error and no field
                ' focus.
                mMsgBox.ErrorMsg("error.technical.difficulties")
                Return False
            End If


            ' The selected combo item carries the order type that ProcessOrderForm and
            ' GetOrderInputData read later from mOrderType.
            mOrderType = CType(cboOrderType.SelectedItem, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderOrderType)).valueObject
            If mOrderType = BridgeTraderOrderType.MKT Then
                ' Market orders take the time-in-force enum's zero value instead of a user choice.
                mTimeInForce = CType(0, BridgeTraderInterfaces.BridgeTraderTimeInForce)
            Else
                ' Every non-market order needs a time-in-force selection; without one, validation
                ' fails.
                If cboOrderTypeExt.SelectedItem IsNot Nothing Then
                    mTimeInForce = CType(cboOrderTypeExt.SelectedItem, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderTimeInForce)).valueObject
                Else
                    mMsgBox.ErrorMsg("error.invalid.value", strMesg)
                    Return False
                End If
            End If

            ' This holds the entry price of the main order and serves as the reference for any
            ' contingent legs.
            Dim dblRequestedPrice As Double

            ' price should not be empty and should not be less than 0 and 
            ' incase AutoFill is active then the value should be greater than 0 and should not expire
            If (mOrderType = BridgeTraderOrderType.STP OrElse mOrderType = BridgeTraderOrderType.LMT) AndAlso
                Not ValidStopLimit(mOrderType, isAbuy, mFill, NumericUpDownLimit, mOperation) Then
                ' ValidStopLimit has already shown its own message and set focus, so only the
                ' failure is returned here.
                Return False
            End If

            ' Stop and limit orders enter at the typed price, while market orders enter at the
            ' fill snapshot.
            If (mOrderType = BridgeTraderOrderType.STP OrElse mOrderType = BridgeTraderOrderType.LMT) Then
                dblRequestedPrice = NumericUpDownLimit.Value
            Else
                dblRequestedPrice = mFill
            End If

            ' Contingent legs are checked as the opposite side and as a Close, so ValidStopLimit
            ' applies the AutoFill band around the main order's price. Example: a buy at 1.2000
            ' with a band half-width of 0.0010 allows a contingent stop of at most 1.1990 and a
            ' contingent limit of at least 1.2010.
            If CheckBoxContingent.Checked Then
                If CheckBoxContingentStop.Checked AndAlso
                    Not ValidStopLimit(BridgeTraderOrderType.STP, Not isAbuy, dblRequestedPrice, NumericUpDownContStop, PTOrderOperationType.Close) Then
                    Return False
                End If

                If CheckBoxContingentLimit.Checked AndAlso
                    Not ValidStopLimit(BridgeTraderOrderType.LMT, Not isAbuy, dblRequestedPrice, NumericUpDownContLimit, PTOrderOperationType.Close) Then
                    Return False
                End If
            End If

            Return True

        End Function

        ''' <summary>
        ''' Reads an integer setting keyed by person, the product's long symbol name, category and
        ''' tag, so the same tag can hold different values per product and person.
        ''' </summary>
        Private Function GetIntConfigurationValue(personNumber As Integer, category As String, tag As String, defaultValue As Integer) As Integer
            ' The remoting client is cast to BTRemotingClient to reach its Configuration object.
            Dim remot = CType(ProTrader.Main.Main.ptApplication.BTRemotingClient, BTRemotingClient)
            Return remot.Configuration.GetConfigurationInt(personNumber, Models.Application.ApplicationModel.SymbolLongName(product), category, tag, defaultValue)
        End Function

        ''' <summary>
        ''' Returns whether a stop or limit price at numericUpDownControl is acceptable against the
        ''' reference price dblFill. New orders, and replacements while the position is open, only
        ''' need the correct side of dblFill. Closes and other replacements must lie outside an
        ''' AutoFill band and within the stop or limit quantity still available. Every failure
        ''' returns False after filling strMsg, and the Finally block then shows the message and
        ''' sets focus once.
        ''' </summary>
        Private Function ValidStopLimit(ByVal orderType As BridgeTraderOrderType, ByVal isAbuy As Boolean,
            ByVal dblFill As Double, ByRef numericUpDownControl As NumericUpDown, ByVal operationType As PTOrderOperationType, Optional ByVal displayMessage As Boolean = True) As Boolean
            ' Each branch stores its text here instead of showing it, so the Finally block can
            ' show a single message.
            Dim strMsg As String = ""
            Dim cp As FxBPricesInterfaces.ICompanyPrices

            Dim AutoFillSAM As Double
            Dim AutoFillLimit As Double

            ' This stays True unless a quantity check fails. It decides whether focus goes to the
            ' size box or to the price control.
            Dim ignoreQuantityValidation = True
            ' opposite marks the sell side; the rules below mirror for buys and sells.
            Dim opposite As Boolean = Not isAbuy

            Try
                ' A zero price fails before any prices are fetched, and the message is the generic
                ' invalid-price text.
                If numericUpDownControl.Value = 0 Then
                    strMsg = mStrings.GetValue("error.invalid.stop.limit.price")
                    Return False
                End If

                ' cp is used only by the band calculation in the Else branch.
                cp = mApplication.GetCurrentPrice(product)

                ' Validation for new orders
                If (operationType <> PTOrderOperationType.Close And operationType <> PTOrderOperationType.Replace) Or (operationType = PTOrderOperationType.Replace AndAlso mOpenPosition.isOpen) Then
                    ' For new orders: a sell stop must be at or below the reference, a sell limit
                    ' at or above it, a buy stop at or above it, and a buy limit at or below it.
                    ' Example: with a reference of 1.2500, a buy stop at 1.2490 is refused with a
                    ' minimum of 1.2500.
                    If orderType = BridgeTraderOrderType.STP And opposite And CDbl(numericUpDownControl.Value) > dblFill Then
                        strMsg = mStrings.GetValue("lbl.maximum.price") + " " + Utilities.FormatPrice(dblFill, product) + vbCrLf + vbCrLf +
                                 mStrings.GetValue("error.invalid.request.price.range")
                        Return False
                    ElseIf orderType = BridgeTraderOrderType.LMT And opposite And CDbl(numericUpDownControl.Value) < dblFill Then

                        strMsg = mStrings.GetValue("lbl.minimum.price") + " " + Utilities.FormatPrice(dblFill, product) + vbCrLf + vbCrLf +
                                 mStrings.GetValue("error.invalid.request.price.range")
                        Return False
                    ElseIf orderType = BridgeTraderOrderType.STP And isAbuy And CDbl(numericUpDownControl.Value) < dblFill Then

                        strMsg = mStrings.GetValue("lbl.minimum.price") + " " + Utilities.FormatPrice(dblFill, product) + vbCrLf + vbCrLf +
                                 mStrings.GetValue("error.invalid.request.price.range")
                        Return False
                    ElseIf orderType = BridgeTraderOrderType.LMT And isAbuy And CDbl(numericUpDownControl.Value) > dblFill Then

                        strMsg = mStrings.GetValue("lbl.maximum.price") + " " + Utilities.FormatPrice(dblFill, product) + vbCrLf + vbCrLf +
                                 mStrings.GetValue("error.invalid.request.price.range")
                        Return False
                    End If
                Else

                    ' The band runs from dblFill minus the first settings model's AutoFillSAM
                    ' value to dblFill plus it. With a fill of 1.2500 and a value of 0.0020, the
                    ' edges are 1.2480 and 1.2520. A sell stop must be at or below the lower edge,
                    ' a sell limit at or above the upper edge, a buy stop at or above the upper
                    ' edge, and a buy limit at or below the lower edge.
                    AutoFillSAM = dblFill - cp.SettingsModels(0).GetSAMData(SAMDataValues.samdata_AutoFillSAM)
                    AutoFillLimit = dblFill + cp.SettingsModels(0).GetSAMData(SAMDataValues.samdata_AutoFillSAM)

                    Dim positionOrderType As BridgeTraderOrderType
                    Dim openPositionOnAccount As IBTOpenPosition
                    Dim stopLimitQty As Integer = 0
                    Dim stopLimitQtyLimit As Integer = 0
                    ' When replacing a pending stop or limit, its own quantity is added back to
                    ' what is available so that it does not block itself. With 0 stop quantity
                    ' available and an existing stop of 5, a new size of 5 passes and 6 fails.
                    If operationType = PTOrderOperationType.Replace Then
                        positionOrderType = mOpenPosition.OrderType
                        openPositionOnAccount = mAccount.OpenPositionByPositionNumber(mOpenPosition.PositionNumber)
                        If positionOrderType = BridgeTraderOrderType.STP Then
                            stopLimitQty = CInt(mOpenPosition.Quantity)
                        ElseIf positionOrderType = BridgeTraderOrderType.LMT Then
                            stopLimitQtyLimit = CInt(mOpenPosition.Quantity)
                        End If
                    Else
                        ' Closes check against the position this form was opened for, which may be
                        ' Nothing; the quantity checks below skip that case.
                        openPositionOnAccount = mOpenPosition
                    End If

                    ' Quantity limits apply only to positions with fills, and they compare the
                    ' main size box even when a contingent leg is being validated.
                    If openPositionOnAccount IsNot Nothing AndAlso orderType = BridgeTraderOrderType.STP AndAlso NumericUpDownSize.Value > (openPositionOnAccount.StopQuantityAvailable + stopLimitQty) AndAlso openPositionOnAccount.Filled > 0 Then
                        ignoreQuantityValidation = False
                        strMsg = mStrings.GetValue("error.invalid.stop.qty.close")
                        Return False
                    ElseIf openPositionOnAccount IsNot Nothing AndAlso orderType = BridgeTraderOrderType.LMT AndAlso NumericUpDownSize.Value > (openPositionOnAccount.LimitQuantityAvailable + stopLimitQtyLimit) AndAlso openPositionOnAccount.Filled > 0 Then
                        ignoreQuantityValidation = False
                        strMsg = mStrings.GetValue("error.invalid.limit.qty.close")
                        Return False
                    ElseIf orderType = BridgeTraderOrderType.STP And opposite And AutoFillSAM < CDbl(numericUpDownControl.Value) Then

                        strMsg = mStrings.GetValue("lbl.maximum.price") + " " + Utilities.FormatPrice(AutoFillSAM, product) + vbCrLf + vbCrLf +
                                 mStrings.GetValue("error.invalid.request.price.range")
                        Return False
                    ElseIf orderType = BridgeTraderOrderType.LMT And opposite And AutoFillLimit > CDbl(numericUpDownControl.Value) Then

                        strMsg = mStrings.GetValue("lbl.minimum.price") + " " + Utilities.FormatPrice(AutoFillLimit, product) + vbCrLf + vbCrLf +
                                 mStrings.GetValue("error.invalid.request.price.range")
                        Return False
                    ElseIf orderType = BridgeTraderOrderType.STP And isAbuy And AutoFillLimit > CDbl(numericUpDownControl.Value) Then

                        strMsg = mStrings.GetValue("lbl.minimum.price") + " " + Utilities.FormatPrice(AutoFillLimit, product) + vbCrLf + vbCrLf +
                                 mStrings.GetValue("error.invalid.request.price.range")
                        Return False
                    ElseIf orderType = BridgeTraderOrderType.LMT And isAbuy And AutoFillSAM < CDbl(numericUpDownControl.Value) Then

                        strMsg = mStrings.GetValue("lbl.maximum.price") + " " + Utilities.FormatPrice(AutoFillSAM, product) + vbCrLf + vbCrLf +
                                 mStrings.GetValue("error.invalid.request.price.range")
                        Return False
                    End If
                End If

                ' Reaching here means no rule rejected the price, so the Finally block stays
                ' silent.
                Return True
            Finally
                ' Inside a function, its own name reads the pending return value set by the Return
                ' statements above, so this block sees the outcome. When displayMessage is False,
                ' failures are silent.
                If Not ValidStopLimit And displayMessage Then
                    If Not ignoreQuantityValidation Then
                        If NumericUpDownSize.Enabled Then
                            NumericUpDownSize.Focus()
                        End If
                    Else
                        If numericUpDownControl IsNot Nothing AndAlso numericUpDownControl.Enabled Then
                            numericUpDownControl.Focus()
                        End If
                    End If
                    ' The cursor is reset before the message box because GetOrderInputData sets a
                    ' wait cursor during submission.
                    Me.Cursor = Cursors.Default
                    mMsgBox.ErrorMsg("", strMsg)
                End If
            End Try
        End Function

#End Region

#Region "Create order"
        ''' <summary>
        ''' Collects the form's values into an order request and dispatches it according to
        ''' mOperation, using the fields ValidOrder set.
        ''' </summary>
        Protected Sub PlaceAnOrder(ByVal buyOrSell As BridgeTraderBuyIndicator, ByVal orderMethod As Base.PTOrder.orderMethods)
            Dim idd As Base.PTOrder.OrderInputData = GetOrderInputData(buyOrSell)
            ProcessOrderForm(idd, orderMethod)
        End Sub

        Private Function GetOrderInputData(buyOrSell As BridgeTraderBuyIndicator) As Base.PTOrder.OrderInputData
            Dim quantity As Integer
            Dim contingentStopTimeInForce As BridgeTraderTimeInForce
            Dim contingentStopRequestedPrice As Double
            Dim contingentLimitTimeInForce As BridgeTraderTimeInForce
            Dim contingentLimitRequestedPrice As Double

            ' CInt rounds the decimal size to the nearest integer.
            quantity = CInt(NumericUpDownSize.Value)
            ' With no contingent legs, each leg keeps GoodForSession and a price of 0 in the
            ' request.
            contingentStopTimeInForce = BridgeTraderTimeInForce.GoodForSession
            contingentStopRequestedPrice = 0
            contingentLimitTimeInForce = BridgeTraderTimeInForce.GoodForSession
            contingentLimitRequestedPrice = 0
            If CheckBoxContingent.Checked Then
                If CheckBoxContingentStop.Checked Then
                    contingentStopTimeInForce = (CType(cboOrderTypeContStopExt.SelectedItem, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderTimeInForce))).valueObject
                    contingentStopRequestedPrice = NumericUpDownContStop.Value
                End If
                If CheckBoxContingentLimit.Checked Then
                    contingentLimitTimeInForce = (CType(cboOrderTypeContLimitExt.SelectedItem, Models.PTListItem(Of BridgeTraderInterfaces.BridgeTraderTimeInForce))).valueObject
                    contingentLimitRequestedPrice = NumericUpDownContLimit.Value
                End If
            End If

            ' The group number is kept only for group forms; single forms replace it with -1
            ' below.
            Dim groupNo As Integer = mApplication.GroupNumber()

            ' The wait cursor and status are set and the form is repainted before the submission
            ' work below.
            Me.Cursor = Cursors.WaitCursor
            SetStatus(mStrings.GetValue("status.processing.request"))
            Me.Refresh()

            Dim optionType As BridgeTraderOptionType
            If RadioButtonPut.Checked Then
                optionType = BridgeTraderOptionType.PUT
            Else
                optionType = BridgeTraderOptionType.CALL
            End If

            Dim expiry As Date
            Dim iCurrencyPrices As FxBPricesInterfaces.ICompanyPrices
            Dim tenor As String

            ' The tenor text picks the expiry. A tenor that parses as a date indexes the settings
            ' by that date; otherwise, the settings are looked up by tenor name and the server
            ' time. If no prices exist, expiry keeps the default Date value. Non-options always
            ' get the same fixed date.
            If Me.IsOption Then
                iCurrencyPrices = mApplication.GetCurrentPrice(product)
                If iCurrencyPrices IsNot Nothing Then
                    tenor = CType(cboTenor.SelectedItem, Models.PTListItem(Of Models.Application.ExpiryDisplay)).valueObject.tenor
                    If IsDate(tenor) Then
                        expiry = iCurrencyPrices.Settings.PricesSettings(CDate(tenor)).ExpirationDate
                    Else
                        expiry = iCurrencyPrices.Settings.PricesSettings(tenor, ProTrader.Main.Main.ptApplication.bridgeTrader.ServerDateTime()).ExpirationDate
                    End If
                End If
            Else
                expiry = DateSerial(1990, 1, 1)
            End If

            Dim requestedPrice As Double
            ' Market opens use the fill snapshot. Market closes use the last bid when selling and
            ' the last ask when buying. Stop and limit orders use the typed price.
            If mOrderType = BridgeTraderOrderType.MKT And Not mOperation = PTOrderOperationType.Close Then
                requestedPrice = mFill
            ElseIf mOperation = PTOrderOperationType.Close And mOrderType = BridgeTraderOrderType.MKT Then

                If buyOrSell = BridgeTraderBuyIndicator.Sell Then
                    requestedPrice = mLastBid
                Else
                    requestedPrice = mLastAsk
                End If
            Else
                ' stop and limit orders
                requestedPrice = NumericUpDownLimit.Value
            End If


            ' Non-option orders carry a strike of 0.
            Dim strike As Double
            If Me.IsOption Then
                strike = NumericUpDownStrike.Value
            Else
                strike = 0
            End If
            Dim person As Long = 0
            ' Single forms send the selected person number with group -1. Group forms leave the
            ' person at 0 and save their per-account sizes first.
            If Not mIsGroupOrderForm Then
                person = CLng(mAccountManager.SelectedPerson)
                groupNo = -1
            Else
                SaveSizeValues()    ' for group order only
            End If


            Dim productTomake As String
            ' Closes and replacements reuse the existing position's product, so the new order
            ' matches it even if the form's product differs.
            If mOperation = PTOrderOperationType.Close Or mOperation = PTOrderOperationType.Replace Then
                productTomake = mOpenPosition.Product
            Else
                productTomake = product
            End If

            ' The create inputs are always built. The change inputs exist only for a replacement
            ' and are what gets resubmitted after the cancel.
            Dim orderInputsCreate As List(Of Base.PTOrder.orderInputs) = GetOrderInputs(False, requestedPrice, productTomake)
            Dim orderInputsChange As List(Of Base.PTOrder.orderInputs) = Nothing
            If mOperation = PTOrderOperationType.Replace Then
                orderInputsChange = GetOrderInputs(True, requestedPrice, productTomake)
            End If
            ' The contingent fields carry their defaults unless the contingent boxes were checked.
            Return New Base.PTOrder.OrderInputData With {.BuyOrSell = buyOrSell, .PersonNumber = person, .Quantity = quantity, .GroupNumber = groupNo,
                                                         .RequestedPrice = requestedPrice, .OptionType = optionType, .Strike = strike,
                                                         .ExpirationDate = expiry,
                                                         .ContingentStopTimeInForce = contingentStopTimeInForce,
                                                         .ContingentStopRequestedPrice = contingentStopRequestedPrice,
                                                         .ContingentLimitTimeInForce = contingentLimitTimeInForce,
                                                         .ContingentLimitRequestedPrice = contingentLimitRequestedPrice,
                                                         .OrderInputs = orderInputsCreate, .ChangePendingOrderInputs = orderInputsChange}
        End Function

        ''' <summary>
        ''' Sends the request: a close goes through CloseOrder, a replacement cancels the pending
        ''' order and resubmits it, and everything else goes through OpenOrder. All three calls
        ''' share the mOrderType, mTimeInForce and mCommission values left by ValidOrder.
        ''' </summary>
        Private Sub ProcessOrderForm(orderData As Base.PTOrder.OrderInputData, orderMethod As Base.PTOrder.orderMethods)

            Select Case mOperation
                ' The close targets the position's own order number and product rather than the
                ' form's product.
                Case PTOrderOperationType.Close
                    ' placing a closed order
                    mOrder.CloseOrder(mOpenPosition.OrderNumber, mOpenPosition.Product, mOrderType, mTimeInForce,
                                      orderData.RequestedPrice, orderData.Quantity, mCommission, orderData.GroupNumber,
                                      orderData.OrderInputs, New Base.PTOrder.extraDataParams(orderMethod), True)

                Case PTOrderOperationType.Replace
                    ' Single forms load the position's account if none is loaded, so that the
                    ' close position lookup below has an account.
                    If mAccount Is Nothing And Not mIsGroupOrderForm Then LoadAccount(mOpenPosition.AccountNumber.ToString.Trim)
                    Dim closePosition As IBTOpenPosition = Nothing
                    ' A pending close order is resolved to its current position by position
                    ' number, so the resubmission can be placed as a close against it.
                    If mOpenPosition.isClose Then closePosition = mAccount.OpenPositionByPositionNumber(mOpenPosition.PositionNumber)
                    ' Each create input is flagged with cancel_order = 1 so that the call below
                    ' cancels the pending order.
                    If orderData.OrderInputs IsNot Nothing Then
                        For Each inp As Base.PTOrder.orderInputs In orderData.OrderInputs  'change into new order
                            inp.cancel_order = 1
                        Next
                    End If
                    mOrder.CancelOrder(mOpenPosition, orderData.GroupNumber, orderData.OrderInputs, New Base.PTOrder.extraDataParams(orderMethod))

                    ' The results are iterated over a shallow copy of the list, so later order
                    ' calls that change mOrder.mOrderResults do not disturb this loop.
                    Dim orderResults As ArrayList = CType(mOrder.mOrderResults.Clone, ArrayList)

                    Dim hasSuccessfulResult = False
                    ' Any result with success code 1 allows the resubmission. A failed person is
                    ' dropped from the change inputs, one matching entry per result. Example: if a
                    ' cancel for persons 101 and 102 fails for 102, only 101 is resubmitted.
                    For Each oResult As IOrderResult In orderResults
                        If oResult IsNot Nothing Then
                            If oResult.SuccessCode = 1 Then
                                hasSuccessfulResult = True
                            ElseIf orderData.ChangePendingOrderInputs IsNot Nothing Then
                                'remove accounts with error as they cannot be submitted
                                Dim n As Integer = -1
                                For i As Integer = 0 To orderData.ChangePendingOrderInputs.Count - 1
                                    If orderData.ChangePendingOrderInputs(i).person_number = CLng(oResult.PersonNumber) Then
                                        n = i
                                        Exit For
                                    End If
                                Next
                                If n >= 0 Then
                                    orderData.ChangePendingOrderInputs.RemoveAt(n)
                                End If
                            End If
                        End If
                    Next

                    ' If no cancel succeeded, nothing is resubmitted.
                    If hasSuccessfulResult Then
                        ' A position with a nonzero order number is resubmitted as a close;
                        ' otherwise, a new open order is placed with the surviving change inputs.
                        If closePosition IsNot Nothing AndAlso closePosition.OrderNumber <> 0 Then
                            mOrder.CloseOrder(closePosition.OrderNumber, closePosition.Product, mOrderType, mTimeInForce,
                                      orderData.RequestedPrice, orderData.Quantity, mCommission, orderData.GroupNumber,
                                      orderData.ChangePendingOrderInputs, New Base.PTOrder.extraDataParams(orderMethod), True)
                        Else

                            mOrder.OpenOrder(orderData.BuyOrSell, mOrderType, mTimeInForce, product, orderData.RequestedPrice,
                                         orderData.Quantity, orderData.PersonNumber, orderData.Strike, orderData.OptionType,
                                         orderData.ExpirationDate, mCommission, orderData.GroupNumber,
                                         orderData.ChangePendingOrderInputs, orderData.ContingentStopTimeInForce, orderData.ContingentStopRequestedPrice,
                                         orderData.ContingentLimitTimeInForce, orderData.ContingentLimitRequestedPrice, New Base.PTOrder.extraDataParams(orderMethod), FxBPricesInterfaces.HedgeType.NOT_USED, True)
                        End If

                    End If

                ' New orders use the create inputs together with the contingent leg settings.
                Case Else
                    mOrder.OpenOrder(orderData.BuyOrSell, mOrderType, mTimeInForce, product, orderData.RequestedPrice,
                                     orderData.Quantity, orderData.PersonNumber, orderData.Strike, orderData.OptionType,
                                     orderData.ExpirationDate, mCommission, orderData.GroupNumber,
                                       orderData.OrderInputs, orderData.ContingentStopTimeInForce, orderData.ContingentStopRequestedPrice,
                                         orderData.ContingentLimitTimeInForce, orderData.ContingentLimitRequestedPrice, New Base.PTOrder.extraDataParams(orderMethod), FxBPricesInterfaces.HedgeType.NOT_USED, True)
            End Select

        End Sub

        ''' <summary>
        ''' Only the first result is inspected, and success code 2 marks a price alert. With the
        ''' setting at 0 (the default), the user is asked non-modally and this method returns,
        ''' leaving the follow-up to OnPriceChangeAlertConfirmResult. Otherwise, it updates the
        ''' results directly; with no results, it does nothing.
        ''' </summary>
        Private Sub CheckForPriceAlerts(orders As IOrders, buyOrSell As BridgeTraderBuyIndicator, orderQty As Long, reqPrice As Double)
            ' If the first order came back with a price change alert, give the user the option to resubmit the order at the new price.
            If mOrder.mOrderResults.Count > 0 Then
                Dim orderResult As IOrderResult = CType(mOrder.mOrderResults.Item(0), IOrderResult)
                If orderResult IsNot Nothing AndAlso
                       orderResult.SuccessCode = 2 Then    ' price alert

                    If GetIntConfigurationValue(CInt(orderResult.PersonNumber), "PRODUCT_SETTINGS", "TREAT_PRICE_ALERT_AS_ERROR", 0) = 0 Then
                        UpdateCursor(Cursors.Default)

                        Dim stringToMsg As String = mStrings.GetValue("do.you.want.to.resubmit.cause.price.changed") + vbCrLf + vbCrLf + mStrings.GetValue("lbl.current.value") + " " + Utilities.FormatPrice(orderResult.SettledPrice, product)
                        ' The callback reads this array by position: orders at 0, side at 1,
                        ' quantity at 2, requested price at 3 and the alert result at 4, so the
                        ' order must not change.
                        mMsgBox.QuestionStrNonModal("title.price.change.alert", stringToMsg, AddressOf OnPriceChangeAlertConfirmResult, New Object() {orders, buyOrSell, orderQty, reqPrice, orderResult})
                        Return
                    End If
                End If
                UpdateWithProcessOrderFormResults(buyOrSell, orderQty, reqPrice)
            End If
        End Sub

        ''' <summary>
        ''' Handles the user's answer to a price alert. Yes resubmits the same orders at the settled
        ''' price; No records the results at the original price.
        ''' </summary>
        Private Sub OnPriceChangeAlertConfirmResult(state As Object)
            Dim msgResult = TryCast(state, Models.Logger.MessageBoxResults)
            Try
                If msgResult IsNot Nothing Then
                    Try
                        ' The original price is read first; on Yes, it is replaced by the alert's
                        ' settled price.
                        Dim newReqPrice As Double = CDbl(msgResult.ExtraData(3))
                        If msgResult.Result = MsgBoxResult.Yes Then
                            Dim orders As IOrders = CType(msgResult.ExtraData(0), IOrders)
                            newReqPrice = CType(msgResult.ExtraData(4), IOrderResult).SettledPrice
                            UpdateCursor(Cursors.WaitCursor)
                            ' Prices are rewritten only for group forms or a single order, and the
                            ' first item's type decides whether all items are treated as opens or
                            ' as closes.
                            If mIsGroupOrderForm OrElse orders.Count = 1 Then
                                If TypeOf (orders.Item(0)) Is IOrderOpen Then
                                    For Each orderOpen In orders
                                        CType(orderOpen, IOrderOpen).RequestedPrice = newReqPrice
                                    Next
                                ElseIf TypeOf (orders.Item(0)) Is IOrderClose Then
                                    For Each orderClose In orders
                                        CType(orderClose, IOrderClose).RequestedPrice = newReqPrice
                                    Next
                                End If
                            End If
                            ' The same order collection is resubmitted with the updated prices.
                            mOrder.BTLPlaceOrder(orders, Nothing, True)
                        Else
                            ' On No, the results are updated with the original side, quantity and
                            ' price from the array.
                            Dim buyOrSell As BridgeTraderBuyIndicator = CType(msgResult.ExtraData(1), BridgeTraderBuyIndicator)
                            Dim orderQty As Long = CLng(msgResult.ExtraData(2))
                            UpdateWithProcessOrderFormResults(buyOrSell, orderQty, newReqPrice)
                        End If
                    Catch ex As Exception
                        ' Errors inside are alerted and not rethrown, and the form is reset for
                        ' every outcome.
                        AlertException(ex)
                        If msgResult.Result = MsgBoxResult.Yes Then ResetForm()
                    End Try
                End If
            Catch exOut As Exception
                ' Errors outside the inner block, such as reading the result, are shown as an
                ' error message.
                mMsgBox.ErrorMsg(exOut)
            Finally
                ' The form resets when there was no answer or the answer was not Yes. A successful
                ' Yes is not reset here, and a failed Yes was already reset in the inner handler.
                If msgResult Is Nothing OrElse msgResult.Result <> vbYes Then
                    ResetForm()
                End If

            End Try
        End Sub
#End Region


    End Class

End Namespace
