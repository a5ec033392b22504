''' <summary>
''' Values a trading position against live quotes, for both stored positions and what-if positions
''' built from open or close orders. Offset picks the closing-side price through PriceValue. Change,
''' RawValue, Value and PnL turn that price into a cash amount, converted by OffsetExchangeRate and
''' rounded to CashRoundingLength. Company prices and option quotes come from the connector on first
''' use and are cached in m_cp and m_option for the object's lifetime. GreekCalculation signs each
''' greek by side and option type and scales it by quantity and contract size.
''' </summary>
<Serializable()> Public Class CBTOpenPosition
    Inherits CBTPosition
    Implements BridgeTraderInterfaces.IBTOpenPosition

#Region "Members and Properties"
    Private m_option As FxBPricesInterfaces.IOptionQuote
    Private m_cp As FxBPricesInterfaces.ICompanyPrices
    Private m_dblRolloverContribution As Double

    Public Overloads ReadOnly Property OptionQuote() As FxBPricesInterfaces.IOptionQuote Implements BridgeTraderInterfaces.IBTOpenPosition.OptionQuote
        Get
            ' The quote is fetched lazily and kept once found. A Nothing result is retried on the
            ' next read, and non-options always get Nothing.
            If m_option Is Nothing Then
                ' The expiry's time of day is passed as the cut time, which selects the connector
                ' overload that takes a CutTime.
                If isOption Then m_option = CType(BTL, CBridgeTrader).BTConnector.AccountOptionQuote(AccountNumber, Product, ExpirationDate, ExpirationDate.TimeOfDay, Strike, isPut, Strategy, Barrier)
            End If
            Return m_option
        End Get
    End Property

    Public Overloads Property RolloverContribution() As Double Implements BridgeTraderInterfaces.IBTOpenPosition.RolloverContribution
        Get
            Return m_dblRolloverContribution
        End Get
        Set(ByVal Value As Double)
            m_dblRolloverContribution = Value
        End Set
    End Property

    ''' <summary>
    ''' This is kept out of XML serialization because every read prices the position at the current
    ''' offset and so triggers quote lookups.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Protected Overrides ReadOnly Property PnL() As Double Implements BridgeTraderInterfaces.IBTOpenPosition.PnL
        Get
            Return HypotheticalPnL(Offset)
        End Get
    End Property

    ''' <summary>
    ''' The scaling factor is stored by InitFromOrder and InitFromClose.
    ''' </summary>
    Protected m_dblFactor As Double = 0

    <System.Xml.Serialization.XmlIgnore()> _
    Protected Overloads ReadOnly Property Value() As Double Implements BridgeTraderInterfaces.IBTOpenPosition.Value
        Get
            Return HypotheticalValue(Offset)
        End Get
    End Property

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' What-if position for a new open order, filled at openPrice unless the order asks a price.
    ''' </summary>
    Friend Sub InitFromOrder(ByVal order As BridgeTraderInterfaces.IOrderOpen, ByVal btl As BridgeTraderInterfaces.IBridgeTrader, ByVal product As String, ByVal orderDate As Date, ByVal factor As Double, ByVal settings As String, ByVal samValue As Double, ByVal openPrice As Double)
        ' A new order is imported with exchange rate 1 and the trader's base currency. When the
        ' order asks no price, it is treated as filled at openPrice.
        ImportOpenOrder(order, btl, product, orderDate, 1, btl.BaseCurrency, samValue, openPrice)
        m_dblFactor = factor
        If Not order.RequestedPrice.HasValue Then Filled = openPrice
    End Sub

    ''' <summary>
    ''' What-if position for a close order of a stored position.
    ''' </summary>
    Friend Sub InitFromClose(ByVal order As BridgeTraderInterfaces.IOrderClose, ByVal position As BridgeTraderInterfaces.IBTOpenPosition, ByVal btl As BridgeTraderInterfaces.IBridgeTrader, ByVal orderDate As Date, ByVal factor As Double, ByVal settings As String)
        ' Unlike a new order, a close takes the stored position's current offset exchange rate and
        ' its base currency.
        ImportOpenOrder(order, position, btl, orderDate, position.OffsetExchangeRate(), position.BaseCurrency)
        m_dblFactor = factor
    End Sub

    ''' <summary>
    ''' Anything that is not a transaction returns 0, and a close returns its own Filled price
    ''' without any quote lookup. Any failure, including a missing quote, is rethrown as a new
    ''' exception that keeps the original as its inner exception and adds account, product, expiry,
    ''' strike and side details.
    ''' </summary>
    Private Function PriceValue(ByVal priceType As FxBPricesInterfaces.PriceValueTypes) As Double
        Dim dblPrice As Double = 0
        If isTransaction Then
            Try
                If isClose Then Return Filled
                If isSpot OrElse isForward Then
                    ' After the first successful fetch the company prices are cached in m_cp, so
                    ' later Ask and Bid reads reuse the same price object.
                    If m_cp Is Nothing Then m_cp = CType(BTL, CBridgeTrader).BTConnector.AccountCompanyPrices(AccountNumber, Product)
                    If m_cp Is Nothing Then Throw New Exception("")
                    dblPrice = m_cp.Prices.PriceData(priceType)
                Else
                    If OptionQuote Is Nothing Then Throw New Exception("")
                    ' Option prices are rounded to the product's decimal places, while spot and
                    ' forward prices are returned unrounded.
                    dblPrice = modBridgeTraderHelper.Round(m_option.PriceData(priceType), CType(BTL, CBridgeTrader).Item(Product).DecimalPlaces)
                End If
            Catch ex As Exception
                Dim strType As String = ""
                Dim strDetails As String = String.Format("", AccountNumber, Product)
                If isSpot Then
                    strType = ""
                ElseIf isOption OrElse isForward Then
                    strDetails &= String.Format("", ExpirationDate)
                    If isOption Then
                        strType = String.Format("", If(isCall, "", ""))
                        strDetails &= String.Format("", Strike)
                    Else
                        strType = ""
                    End If
                End If
                If Not String.IsNullOrEmpty(strType) Then strType = String.Format("", If(isBuy, "", ""), strType)
                Throw New Exception(String.Format("", priceType.ToString().ToLower(), strType, strDetails), ex)
            End Try
        End If
        Return dblPrice
    End Function

    Protected Function GreekData(ByVal greekType As FxBPricesInterfaces.GreekValueTypes) As Double Implements BridgeTraderInterfaces.IBTOpenPosition.GreekData
        Return GreekCalculation(greekType, OptionQuote)
    End Function

    ''' <summary>
    ''' Spot and forward count as delta 1, signed by side, and 0 for every other greek. Options read
    ''' the raw greek from the ask for buys and the bid for sells, take its absolute value, then
    ''' apply a sign per greek. The quote parameter shadows the OptionQuote property, so callers can
    ''' pass a hypothetical quote. Example: a sold call with raw delta 0.45, quantity 2 and contract
    ''' size 100000 gives -1 × 0.45 × 2 × 100000 = -90000.
    ''' </summary>
    Protected Function GreekCalculation(ByVal greekType As FxBPricesInterfaces.GreekValueTypes, ByVal OptionQuote As FxBPricesInterfaces.IOptionQuote) As Double Implements BridgeTraderInterfaces.IBTOpenPosition.HypotheticalGreekData
        Dim direction As Integer = 1
        Dim greekValue As Double
        If isSpot OrElse isForward Then
            If greekType = FxBPricesInterfaces.GreekValueTypes.Delta Then
                greekValue = 1
                If isSell Then direction = -1
            Else
                greekValue = 0
            End If
        Else
            Dim priceType As FxBPricesInterfaces.PriceValueTypes
            If isBuy Then
                priceType = FxBPricesInterfaces.PriceValueTypes.Ask
            Else
                priceType = FxBPricesInterfaces.PriceValueTypes.Bid
            End If
            greekValue = Math.Abs(OptionQuote.GreekDataRaw(greekType, priceType))
            Select Case greekType
                Case FxBPricesInterfaces.GreekValueTypes.Delta
                    ' Delta, Rho and DeltaPercent are negative for short calls and long puts.
                    ' Gamma and Vega are negative for any sell, and Theta for any buy.
                    If (isSell And isCall) Or (isBuy And isPut) Then direction = -1
                Case FxBPricesInterfaces.GreekValueTypes.Gamma
                    If isSell Then direction = -1
                Case FxBPricesInterfaces.GreekValueTypes.Theta
                    If isBuy Then direction = -1
                Case FxBPricesInterfaces.GreekValueTypes.Rho
                    If (isSell And isCall) Or (isBuy And isPut) Then direction = -1
                Case FxBPricesInterfaces.GreekValueTypes.DeltaPercent
                    If (isSell And isCall) Or (isBuy And isPut) Then direction = -1
                Case FxBPricesInterfaces.GreekValueTypes.Vega
                    If isSell Then direction = -1
            End Select
        End If
        Return direction * greekValue * Quantity * ContractSize
    End Function

    Protected Overloads Function OffsetExchangeRate() As Double Implements BridgeTraderInterfaces.IBTOpenPosition.OffsetExchangeRate
        Return OffsetExchangeRate(Me.BaseCurrency)
    End Function

    ''' <summary>
    ''' When the trader does not use exchange rates the result is 1. Otherwise it is the mid rate of
    ''' Product against currency at dateRequest, or at the server's current time when no date is
    ''' given. Errors are rethrown with symbol, currency and requested time, keeping the original as
    ''' the inner exception.
    ''' </summary>
    Friend Overloads Function OffsetExchangeRate(ByVal currency As String, Optional ByVal dateRequest As Date? = Nothing) As Double
        Dim dblRate As Double
        Dim dtRequest As Date
        Try
            If BTL.UseExchangeRate Then
                dtRequest = dateRequest.GetValueOrDefault(BTL.ServerDateTime())
                dblRate = CType(BTL, CBridgeTrader).BTConnector.GetExchangeRate(Product, currency, dtRequest).PriceData(FxBPricesInterfaces.PriceValueTypes.Mid)
            Else
                dblRate = 1
            End If
        Catch ex As Exception
            Dim strDetails As String = String.Format("", Product, currency)
            Dim strPrefix As String = ""
            If Not dateRequest.HasValue Then strPrefix = ""
            strDetails &= String.Format("", dtRequest)
            Throw New Exception(String.Format("", strPrefix, strDetails), ex)
        End Try
        Return dblRate
    End Function

    Protected Function HypotheticalPnL(ByVal OffsetValue As Double) As Double Implements BridgeTraderInterfaces.IBTOpenPosition.HypotheticalPnL
        ' CostRaw is added to the unrounded value and the sum is rounded once, so the result can
        ' differ from the rounded Value plus cost.
        Return modBridgeTraderHelper.Round(RawValue(OffsetValue) + CostRaw, CashRoundingLength)
    End Function

    Private Function RoundedValue(ByVal OffsetValue As Double) As Double
        Return modBridgeTraderHelper.Round(RawValue(OffsetValue), CashRoundingLength)
    End Function

    Private Function RawValue(ByVal OffsetValue As Double) As Double
        Dim dblValue As Double = 0
        ' Spot positions value their price change through the class's default indexed member, and
        ' other kinds use SpotOpenValue at the offset price. Both paths use the offset exchange
        ' rate to the position's base currency.
        If isSpot Then
            dblValue = Me(Change(OffsetValue), OffsetExchangeRate(), Quantity)
        Else
            ' For non-spot positions, the sign of SpotOpenValue's result is flipped.
            dblValue = -1 * SpotOpenValue(OffsetValue, OffsetExchangeRate(), Quantity)
        End If
        Return dblValue
    End Function

    Public Function HypotheticalValue(ByVal OffsetValue As Double) As Double
        Return RoundedValue(OffsetValue)
    End Function

    ''' <summary>
    ''' The result is 0 for non-options and for options whose quote cannot be fetched.
    ''' </summary>
    Public Function DaysToExpire() As Double
        Dim dblDays As Double
        If isOption Then
            If OptionQuote IsNot Nothing Then dblDays = OptionQuote.DaysToExpire
        Else
            dblDays = 0
        End If
        Return dblDays
    End Function

    ''' <summary>
    ''' The quote's volatility is returned for options, and 0 for non-options or when no quote is
    ''' available.
    ''' </summary>
    Public Function OffsetVolatility() As Double
        Dim dblVolatility As Double
        If isOption Then
            If OptionQuote IsNot Nothing Then dblVolatility = OptionQuote.OptionCalcData(FxBPricesInterfaces.OptionCalcValueTypes.Volatility)
        End If
        Return dblVolatility
    End Function
#End Region

#Region "Properties"
    Public ReadOnly Property Ask() As Double
        Get
            Return PriceValue(FxBPricesInterfaces.PriceValueTypes.Ask)
        End Get
    End Property

    Public ReadOnly Property Bid() As Double
        Get
            Return PriceValue(FxBPricesInterfaces.PriceValueTypes.Bid)
        End Get
    End Property

    Public Overloads ReadOnly Property Change() As Double Implements BridgeTraderInterfaces.IBTOpenPosition.Net
        Get
            Return Change(Offset)
        End Get
    End Property

    ''' <summary>
    ''' For a close order the reference price is the fill of the position being closed, not this
    ''' order's own fill, so the change measures the closed position's move.
    ''' </summary>
    Friend Overloads ReadOnly Property Change(ByVal OffsetValue As Double) As Double
        Get
            Dim dblFilled As Double = Filled
            If isClose Then dblFilled = CType(PositionBeingClosed, BridgeTraderInterfaces.IBTPosition).Filled
            Return GetPriceChange(dblFilled, OffsetValue)
        End Get
    End Property

    ''' <summary>
    ''' A buy would be offset by selling at the bid, and a sell by buying at the ask. Each read
    ''' calls PriceValue, so a failed quote lookup surfaces here as an exception.
    ''' </summary>
    Public ReadOnly Property Offset() As Double Implements BridgeTraderInterfaces.IBTOpenPosition.Offset
        Get
            Dim dblOffset As Double
            If isBuy Then
                dblOffset = Me.Bid
            Else
                dblOffset = Ask
            End If
            Return dblOffset
        End Get
    End Property

    Public ReadOnly Property DayCashPnL() As Double Implements BridgeTraderInterfaces.IBTOpenPosition.DayCashPnL
        Get
            ' The stored rollover share is subtracted from the rounded value at the current
            ' offset.
            Return Me.Value - RolloverContribution
        End Get
    End Property
#End Region
End Class
