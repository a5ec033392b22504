' Turns prices, strikes, money amounts and positions into display text and picks price-change
' colors. Numeric formatting funnels through the four-argument DoubleToStr. Callers that pass no
' culture get ptApplication.CurrentPTPCulture, while the US-locale switches pass USCULTURE
' instead. Decimal places come from the application model: per symbol for prices, per symbol and
' expiry for strikes, and from the cash rounding length for non-price values. FormatToolTip
' combines these helpers with localized labels from Strings.GetValue to build a multi-line summary
' of one position.
Option Strict On
Imports ProTrader.Main.Main
Imports ProTrader.Base
Imports Models.Application

Namespace Utilities
Module Format

    ''' <summary>
    ''' Selects which direction of change GetMoneyColor colors; a change outside the chosen
    ''' direction falls back to the caller's fail color.
    ''' </summary>
    Enum MoneyColorEnum
        mceHigherOrLower    ' shows "Lower" when price declines; "Higher" when price increases 
        mceHigher           ' shows "Higher" when price increases only; same color if price declines 
        mceLower            ' shows "Lower" when price decreases only; same color if price increases 
        mceHigherOrEqual    ' shows "Higher" if price increases or remains the same
        mceLowerOrEqual     ' shows "Lower" if price decreases or remains the same
    End Enum


    ''' <summary>
    ''' Formats with the cash rounding length rather than a symbol's price precision.
    ''' </summary>
    Public Function FormatNonPriceValue(ByVal varMoney As Double) As String
        Return DoubleToStr(varMoney, NonPriceValueFormatString(varMoney))
    End Function

    Public Function NonPriceValueFormatString(ByVal varMoney As Double) As String

        Dim strFormat As String
        Dim intRoundingLength As Integer

        ' format: 9,999,999,999,999,99.00
        strFormat = "###,###,###,###,##"

        intRoundingLength = Main.ptApplication.CashRoundingLength

        ' The decimal part comes from the model, so the digits after the separator track
        ' CashRoundingLength.
        strFormat = strFormat & ApplicationModel.FinancialDataFormatsInstance.GetDecimalFormatString(intRoundingLength)

        Return strFormat

    End Function

    ''' <summary>
    ''' Rounds to the symbol's configured decimal places; the US-locale flag only changes the
    ''' separators, not the precision.
    ''' </summary>
    Public Function FormatPrice(ByVal varValue As Double, ByVal varSymbol As String, Optional ByVal blnUseUSLocale As Boolean = False) As String
        Dim symbolDP As Integer = ApplicationModel.GetSymbolDecimalPlaces(varSymbol)
        If Not blnUseUSLocale Then
            Return FormatValueWithDecimals(varValue, symbolDP)
        Else
            Return FormatValueWithDecimals(varValue, symbolDP, MibeVanPrices.modSharedFunctions.USCULTURE)
        End If
    End Function
    ''' <summary>
    ''' Strike precision can depend on expiry, so the format string is looked up from both symbol
    ''' and expiry.
    ''' </summary>
    Public Function FormatStrike(ByVal value As Double, ByVal symbol As String, ByVal expiry As DateTime, Optional ByVal useUSLocale As Boolean = False) As String
        Dim strikeFormatString As String = ApplicationModel.FinancialDataFormatsInstance.GetStrikeFormatString(symbol, expiry)
        If Not useUSLocale Then
            Return DoubleToStr(value, strikeFormatString)
        Else
            Return DoubleToStr(value, strikeFormatString, MibeVanPrices.modSharedFunctions.USCULTURE)
        End If
    End Function
    ''' <summary>
    ''' Gives the same format string FormatPrice applies for the symbol, for callers that format
    ''' values themselves.
    ''' </summary>
    Public Function PriceFormatString(ByVal varSymbol As String) As String
        Return DecimalFormatString(ApplicationModel.GetSymbolDecimalPlaces(varSymbol))

    End Function

    ' no rounding
    Public Function DoubleToStr(ByVal varValue As Double) As String
        Return DoubleToStr(varValue, "G")
    End Function

    ' no rounding;
    Public Function DoubleToStr(ByVal varValue As Double, ByVal culture As Globalization.CultureInfo) As String
        Return DoubleToStr(varValue, "G", culture)
    End Function

    Public Function DoubleToStr(ByVal varValue As Double, ByVal strFormat As String) As String
        Return DoubleToStr(varValue, strFormat, Main.ptApplication.CurrentPTPCulture)
    End Function


    ' no rounding;
    Public Function DoubleToStr(ByVal varValue As Double, ByVal strFormat As String, ByVal culture As Globalization.CultureInfo) As String
        ' All overloads end here; strFormat is a standard or custom .NET numeric format applied
        ' with the given culture's separators.
        Return varValue.ToString(strFormat, culture)

    End Function

    ''' <summary>
    ''' Returns an empty string when pos is Nothing, or when the current user may not trade that
    ''' kind of product (options versus everything else). Otherwise it builds one "label : value"
    ''' line per field, in a fixed order.
    ''' </summary>
    Public Function FormatToolTip(ByRef pos As BridgeTraderInterfaces.IBTPosition) As String
        Dim varToolTip As New System.Text.StringBuilder
        Dim status As String = String.Empty

        If pos Is Nothing Then Return String.Empty
        If pos.isOption Then
            If Not PTUser.currentUser.AllowOptionTrading Then Return String.Empty
        ElseIf Not PTUser.currentUser.AllowCashTrading Then
            Return String.Empty
        End If
        ' Status is checked in this order, so a cancelled order reads as cancelled even if it is
        ' also flagged filled. When no flag matches, the status line still appears with an empty
        ' value.
        If pos.isCancelled Then
            status = Strings.GetValue("lbl.cancelled")
        ElseIf pos.isFilled And Not pos.isClose Then
            status = Strings.GetValue("lbl.processed")
        ElseIf pos.isFilled And pos.isClose Then
            status = Strings.GetValue("lbl.closed")
        ElseIf pos.isPending Then
            status = Strings.GetValue("lbl.pending")
        End If

        varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.status"), status))
        varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.order.number"), pos.OrderNumber.ToString))
        varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.product"), pos.Product))

        If pos.isSpot Then
            varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.type"), Strings.GetValue("lbl.order.type.cash")))
        ElseIf pos.isOption Then
            ' DirectCast requires the concrete CBTPosition type for option positions; any other
            ' IBTPosition implementation throws InvalidCastException here.
            Dim optionType As BridgeTraderInterfaces.OptionStrategies = DirectCast(pos, CBTPosition).Strategy
            ' Knock-out options get their own call or put label; every other strategy uses the
            ' plain label.
            If pos.isCall Then
                varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.type"),
                                                    Strings.GetValue(If(optionType = BridgeTraderInterfaces.OptionStrategies.netKnockOutOption, "lbl.order.type.knockoutcall", "lbl.order.type.call"))))
            Else
                varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.type"),
                                                    Strings.GetValue(If(optionType = BridgeTraderInterfaces.OptionStrategies.netKnockOutOption, "lbl.order.type.knockoutput", "lbl.order.type.put"))))
            End If
        Else
            varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.type"), Strings.GetValue("lbl.order.type.forward")))
        End If

        If Not pos.isFilled Then
            ' Column captions may hold line breaks, which are stripped so each entry stays on one
            ' tooltip line. Order type is shown only while the order is unfilled.
            varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.order.type").Replace(vbCrLf, ""), FormatOrderType(pos)))
        End If

        If pos.isBuy Then
            varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.buy.or.sell"), Strings.GetValue("lbl.order.buy")))
        Else
            varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.buy.or.sell"), Strings.GetValue("lbl.order.sell")))
        End If

        varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.quantity"), pos.Quantity.ToString))

        ' Contract size and total quantity are listed only for filled positions that are still
        ' open.
        If pos.isFilled And pos.isOpen Then
            varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.contract.size").Replace(vbCrLf, ""), pos.ContractSize.ToString))
            varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.total.qty").Replace(vbCrLf, ""), pos.TotalQuantity.ToString))
        End If

        ' Cash positions get neither strike nor expiry, forwards get expiry only, and options get
        ' both.
        If Not pos.isSpot Then
            If pos.isOption Then
                varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.strike").Replace(vbCrLf, ""), FormatStrike(pos.Strike, pos.Product, pos.ExpirationDate)))
            End If
            varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.expiry").Replace(vbCrLf, ""), DateTimeToShortStr(pos.ExpirationDate)))
        End If

        ' Open fills show cost and closed fills show realised profit or loss, both rounded to the
        ' position's own cash rounding length.
        If pos.isFilled Then
            varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.filled").Replace(vbCrLf, ""), FormatPrice(pos.Filled, pos.Product)))

            If pos.isOpen Then
                varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.cost").Replace(vbCrLf, ""), FormatValueWithDecimals(pos.Cost, pos.CashRoundingLength)))
            Else
                varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.realised.pl").Replace(vbCrLf, ""), FormatValueWithDecimals(pos.PnL, pos.CashRoundingLength)))
            End If

        End If

        varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.currency").Replace(vbCrLf, ""), pos.BaseCurrency))
        varToolTip.AppendLine(String.Format("{0} : {1}", Strings.GetValue("col.order.date").Replace(vbCrLf, ""), DateTimeToShortStr(pos.OrderDate)))
        Return varToolTip.ToString
    End Function

    ''' <summary>
    ''' Starts from the localized order-type and time-in-force text. For order types other than
    ''' estimated and market-at-open it appends the limit prefix and the requested price. That price
    ''' becomes 0 when RequestedPrice has no value.
    ''' </summary>
    Public Function FormatOrderType(pos As BridgeTraderInterfaces.IBTPosition) As String

        Dim formattedText = Models.PTPosition.GetOrderTypeTimeInForceLocalizedDisplayText(pos.OrderType, pos.TimeInForce)

        If (pos.OrderType <> BridgeTraderInterfaces.BridgeTraderOrderType.ptEstimated AndAlso pos.OrderType <> BridgeTraderInterfaces.BridgeTraderOrderType.ptMarketAtOpen) Then
            formattedText += Strings.GetValue("lbl.open.position.limit.prefix") & FormatPrice(pos.RequestedPrice.GetValueOrDefault, pos.Product)
        End If

        Return formattedText
    End Function

    ''' <summary>
    ''' Without a symbol there is no rounding: the value is written with the "G" format, so
    ''' 1.23456789 stays as is.
    ''' </summary>
    Public Function FormatPrice(ByVal varValue As Double, Optional ByVal blnUseUSLocale As Boolean = False) As String

        If Not blnUseUSLocale Then
            Return DoubleToStr(varValue)
        Else
            Return DoubleToStr(varValue, MibeVanPrices.modSharedFunctions.USCULTURE)
        End If

    End Function

    ' to format a value based on amount of decimal places; rounded to specified amount of decimal places
    ' to be used instead of FormatPrice(); does not have market limits but are based on the number of decimal digits to be formatted
    Public Function FormatValueWithDecimals(ByVal varValue As Double, ByVal decimalPlaces As Integer) As String
        Return FormatValueWithDecimals(varValue, decimalPlaces, Main.ptApplication.CurrentPTPCulture)
    End Function

    ' to format a value based on amount of decimal places; rounded to specified amount of decimal places
    ' to be used instead of FormatPrice(); does not have market limits but are based on the number of decimal digits to be formatted
    Public Function FormatValueWithDecimals(ByVal varValue As Double, ByVal decimalPlaces As Integer, ByVal culture As Globalization.CultureInfo) As String
        Return DoubleToStr(varValue, DecimalFormatString(decimalPlaces), culture)
    End Function

    ''' <summary>
    ''' Central source of decimal format strings; FormatValueWithDecimals and PriceFormatString both
    ''' go through it.
    ''' </summary>
    Public Function DecimalFormatString(ByVal decimalPlaces As Integer) As String
        Return ApplicationModel.FinancialDataFormatsInstance.GetDecimalFormatString(decimalPlaces)
    End Function

    'format as percentage with two decimal places
    Public Function FormatPercentage(ByVal varValue As Double) As String
        ' The "%" in the pattern multiplies by 100, so 0.1234 gives "12.34 %". It uses Visual
        ' Basic Format with the thread culture, not CurrentPTPCulture.
        Return Microsoft.VisualBasic.Strings.Format(varValue, "0.00 %")
    End Function

    ''' <summary>
    ''' Thresholds are checked from largest down, and negative values always reach the last branch.
    ''' 2,340,000 gives "2.3M" and 12,345 gives "12.3K". From 100,000 to 999,999, FormatNumber with
    ''' -1 uses the regional default decimals, so 250,000 shows as 250 with those decimals plus "K".
    ''' Only values under 10,000 use decimalPlaces.
    ''' </summary>
    Public Function FormatAbbreviatedNumber(ByVal varValue As Double, ByVal decimalPlaces As Integer) As String
        If varValue >= 1000000 Then 'million up
            Return (varValue / 1000000).ToString("0.#") & "M"
        ElseIf varValue >= 100000 Then 'hundred thousand + ' >= 100000
            Return FormatNumber(varValue / 1000, -1) & "K"
        ElseIf varValue >= 10000 Then 't000 up
            Return (varValue / 1000).ToString("0.#") & "K"
        Else 'normal; less than 10000
            Return FormatValueWithDecimals(varValue, decimalPlaces)
        End If
    End Function


    Public Function GetMoneyColor(ByVal dblPrevious As Double, ByVal dblCurrent As Double, ByVal failColor As System.Drawing.Color,
                                  Optional ByVal changeWhenCurrentIs As MoneyColorEnum = MoneyColorEnum.mceHigherOrLower) As Drawing.Color
        ' A zero on either side is treated as no data and gives Blue whatever the mode.
        If dblCurrent = 0 Or dblPrevious = 0 Then
            Return System.Drawing.Color.Blue
        Else
            ' The OrEqual modes are tested first so that an unchanged price still gets a color.
            ' Under mceHigherOrLower, previous 10 and current 10 match no branch and return
            ' failColor, as does a rise to 11 under mceLower.
            If dblCurrent >= dblPrevious And changeWhenCurrentIs = MoneyColorEnum.mceHigherOrEqual Then
                Return Main.workspace.styles.priceChange.foreColorPriceIncreased.ToColor
            ElseIf dblCurrent <= dblPrevious And changeWhenCurrentIs = MoneyColorEnum.mceLowerOrEqual Then
                Return Main.workspace.styles.priceChange.foreColorPriceDecreased.ToColor
            ElseIf dblCurrent > dblPrevious And (changeWhenCurrentIs = MoneyColorEnum.mceHigherOrLower Or changeWhenCurrentIs = MoneyColorEnum.mceHigher) Then
                Return Main.workspace.styles.priceChange.foreColorPriceIncreased.ToColor
            ElseIf dblCurrent < dblPrevious And (changeWhenCurrentIs = MoneyColorEnum.mceHigherOrLower Or changeWhenCurrentIs = MoneyColorEnum.mceLower) Then
                Return Main.workspace.styles.priceChange.foreColorPriceDecreased.ToColor
            Else
                Return failColor
            End If
        End If
    End Function

    ''' <summary>
    ''' Math.Round uses banker's rounding by default, so with 0 decimal places 2.5 gives 2 and 3.5
    ''' gives 4.
    ''' </summary>
    Public Function RoundPrice(ByVal value As Double, ByVal Symbol As String) As Double
        Dim maxDP As Integer = ApplicationModel.GetSymbolDecimalPlaces(Symbol)

        Return Math.Round(value, maxDP)
    End Function


    ' like VB6 fix()
    Private Function Truncate(ByVal value As Double, ByVal decimalPlaces As Integer) As Double
        ' Cuts digits toward zero in Decimal. For 12.3456 with 2 places: integer 12, remainder
        ' 0.3456, scaled to 34.56, truncated to 34, divided back to 0.34, giving 12.34; -12.3456
        ' gives -12.34. New Decimal throws OverflowException for NaN, infinity or doubles beyond
        ' Decimal's range.
        Dim dblPrice As Decimal = New Decimal(value)

        ' this only removes the decimal portion, just like VB6 fix()
        Dim dblReturnValue As Double = Decimal.Truncate(dblPrice)

        ' Zero or negative decimalPlaces return just the integer part.
        If decimalPlaces < 1 Then
            Return dblReturnValue
        End If

        Dim dblRem As Double = Decimal.Remainder(dblPrice, Decimal.One)

        Dim modulus As Double = Math.Pow(10, decimalPlaces)
        dblRem = Decimal.Truncate(Decimal.Multiply(New Decimal(dblRem), New Decimal(modulus)))
        dblRem = dblRem / modulus

        Return dblReturnValue + dblRem

    End Function
End Module
End Namespace
