' Supports account balance and margin work. It reads a configured margin surplus per symbol, folds
' a group of same-contract positions into PositionTotals, resolves cross rates through an
' overridable exchange-rate lookup, and re-raises parent-account updates as this account's.
' BalanceTotals captures four figures from one position. AccountBalanceInfo is built from an
' account ID, or from positions plus optional totals. WithAdjustments returns a copy that carries
' balance, liquidity and margin adjustments plus collateral, and the EndBalance, InitialMargin and
' CashExcess properties fold these in when read.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports System.Math

Partial Public Class CBTAccount
    Implements BridgeTraderInterfaces.IBTAccount

    ''' <summary>
    ''' Does nothing here; a derived class can override it to act on a computed margin scenario
    ''' collection.
    ''' </summary>
    Protected Overridable Sub OnMarginCalculated(mgnData As CBTAccount.MarginScenarioDataRowCollection)

    End Sub

    ''' <summary>
    ''' Reads the "WppMarginSurplus" setting for this spot and symbol. G10 symbols use the "Wpp.G10"
    ''' index with 15 as the last argument, and all others use "Wpp" with 20. The DirectCast fails
    ''' if m_btl is not a CBridgeTrader.
    ''' </summary>
    Private Function GetMarginSurplus(spotID As Integer, Symbol As String) As Double
        Dim currObj As FxBPricesInterfaces.ISymbol = DirectCast(m_btl, CBridgeTrader).Item(Symbol)
        Dim index As String = "Wpp"
        Dim offset As Double = 20

        If currObj.IsG10 Then
            index = "Wpp.G10"
            offset = 15
        End If

        Return m_btl.RemotingClient.Configuration.GetConfigurationDouble(spotID, Symbol, "WppMarginSurplus", index, offset)
    End Function

    ''' <summary>
    ''' Walks positions on one contract. It adds net non-option quantity into FirstQuantity, spot
    ''' quantity into SecondQuantity, and sold-option quantity and open value into ThirdQuantity and
    ''' ThirdAmount. FourthAmount becomes the quantity-weighted average spot fill. FirstAmount and
    ''' SecondAmount hold a price and exchange rate from the newest order, or from a new order.
    ''' </summary>
    Private Shared Function CalculatePositionData(ByRef Positions As IEnumerable(Of IBTOpenPosition), BaseCurrency As String) As PositionTotals

        Dim rv As PositionTotals

        Dim TradeValue As Double
        Dim LastOrderNumber As Long
        Dim QtyDiff As Long
        Dim cp As CBTPosition = Nothing
        ' A very early starting date, so the first dated position passes the "later than" test.
        Dim LastOrderDate As Date = #1/1/1000#

        'one or more positions with the same contract
        For Each p As IBTOpenPosition In Positions

            ' A new order fixes FirstAmount and SecondAmount. Moving LastOrderDate to 9/9/9999
            ' makes the newest-order check below fail for every later position, so these values
            ' are not overwritten.
            If DirectCast(p, CBTOpenPosition).NewOrder Then
                If p.isSpot Then
                    rv.FirstAmount = p.RequestedPrice.GetValueOrDefault()
                Else
                    rv.FirstAmount = DirectCast(p, CBTOpenPosition).underlying_spot_price
                End If

                rv.SecondAmount = p.OpenExchangeRate
                LastOrderDate = #9/9/9999#
            End If

            QtyDiff = p.Quantity

            If p.isClose Then
                ' A close counts the quantity still open after it: closing 3 of a 10-lot position
                ' gives QtyDiff 7.
                QtyDiff = DirectCast(p, CBTPosition).PositionBeingClosed.Quantity - p.Quantity
            End If

            ' cp supplies the fill price, side and open rate. For an open position it is the
            ' position itself; otherwise it is the position being closed.
            If p.isOpen Then
                cp = DirectCast(p, CBTPosition)
            Else
                cp = DirectCast(DirectCast(p, CBTPosition).PositionBeingClosed, CBTPosition)
            End If

            If Not p.isOption Then
                rv.FirstQuantity += QtyDiff
            End If

            If p.isSpot Then
                rv.SecondQuantity += QtyDiff

                ' Amount Base Currency ------------------------------------------------
                TradeValue += QtyDiff * cp.Filled

            ElseIf p.isOption Then
                ' Side SELL -----------------------------------------------------------
                If cp.isSell Then
                    rv.ThirdQuantity += QtyDiff
                    rv.ThirdAmount += cp.SpotOpenValue(cp.Filled, cp.OpenExchangeRate, QtyDiff)
                End If
            End If

            ' A position replaces the tracked newest order only when both its date is later and
            ' its order number is higher than the current best.
            If LastOrderDate < #9/9/9999# And p.OrderDate > LastOrderDate And p.OrderNumber > LastOrderNumber Then
                LastOrderDate = p.OrderDate
                LastOrderNumber = p.OrderNumber
                rv.SecondAmount = p.OpenExchangeRate

                If p.isOption Then
                    rv.FirstAmount = DirectCast(p, CBTOpenPosition).underlying_spot_price
                Else
                    rv.FirstAmount = p.Filled
                End If
            End If
        Next

        ' Guards against dividing by zero. Example: spot QtyDiffs of 100 filled at 1.10 and 300 at
        ' 1.20 give TradeValue 470 and SecondQuantity 400, so FourthAmount is 1.175.
        If rv.SecondQuantity = 0 Then
            rv.FourthAmount = 0

        Else
            rv.FourthAmount = TradeValue / rv.SecondQuantity

        End If

        Return rv

    End Function

    ''' <summary>
    ''' Any lookup failure, and a Nothing result, surface as one exception with the cause kept as
    ''' the inner exception. On success it returns the price's OpenExchangeRate value.
    ''' </summary>
    Private Function GetCrossRate(product As String, BaseCurrency As String) As Double
        Dim exr As IPrices

        Try
            exr = GetExchangeRate(product, BaseCurrency)

            If exr Is Nothing Then Throw New Exception("connected price is nothing")

        Catch ex As Exception
            Throw New Exception("Error calculating Cross rate", ex)

        End Try

        Return exr.PriceData(PriceValueTypes.OpenExchangeRate)
    End Function

    ''' <summary>
    ''' Overridable so a derived class can supply rates. By default it asks the connector for the
    ''' rate at the server's current time.
    ''' </summary>
    Protected Overridable Function GetExchangeRate(Product As String, BaseCurrency As String) As FxBPricesInterfaces.IPrices
        Return DirectCast(m_btl, CBridgeTrader).BTConnector.GetExchangeRate(Product, BaseCurrency, m_btl.ServerDateTime)
    End Function

    ''' <summary>
    ''' Re-raises a parent account's update as this account's by pointing e.Account at Me before
    ''' OnUpdate.
    ''' </summary>
    Private Sub ParentAccount_Update(e As BridgeTraderInterfaces.accountUpdateEventArgs) Handles m_parentAcct.AccountUpdate
        e.Account = Me
        OnUpdate(e)
    End Sub

    ''' <summary>
    ''' Snapshot of a position's total initial margin, credit line, multiplier and end balance,
    ''' taken once at construction.
    ''' </summary>
    Private Class BalanceTotals
        Public ReadOnly Property InitialMargin() As Double
            Get
                Return m_initialMargin
            End Get
        End Property
        Private m_initialMargin As Double
        Public ReadOnly Property CreditLine() As Double
            Get
                Return m_creditLine
            End Get
        End Property
        Private m_creditLine As Double
        Public ReadOnly Property Multiplier() As Double
            Get
                Return m_multiplier
            End Get
        End Property
        Private m_multiplier As Double
        Public ReadOnly Property EndBalance() As Double
            Get
                Return m_endBalance
            End Get
        End Property
        Private m_endBalance As Double
        Public Sub New(position As CBTPosition)
            m_initialMargin = position.TotalInitialMargin
            m_creditLine = position.CreditLine
            m_multiplier = position.Multiplier
            m_endBalance = position.EndBalance
        End Sub
    End Class

    Partial Private Class AccountBalanceInfo
        Implements IBTAccountBalanceInfo
        Private ReadOnly m_bridgeTrader As IBridgeTrader

        ''' <summary>
        ''' No positions and no totals, so the balance figures stay zero and the account number
        ''' comes from accountID, or from the user ID if it is empty.
        ''' </summary>
        Public Sub New(bridgeTrader As IBridgeTrader, accountID As String)
            Me.New(bridgeTrader, Nothing, accountID, Nothing)
        End Sub

        ''' <summary>
        ''' The account number and base currency come from the first position when any are given.
        ''' </summary>
        Public Sub New(bridgeTrader As IBridgeTrader, positions As IEnumerable(Of IBTPosition), totals As BalanceTotals)
            Me.New(bridgeTrader, positions, Nothing, totals)
        End Sub

        ''' <summary>
        ''' Shared body of the public constructors. Totals, when given, overwrite the zeroed
        ''' figures.
        ''' </summary>
        Private Sub New(bridgeTrader As IBridgeTrader, positions As IEnumerable(Of IBTPosition), accountID As String, totals As BalanceTotals)
            m_bridgeTrader = bridgeTrader
            m_positions = New List(Of IBTPosition)
            m_products = New HashSet(Of String)

            m_collateral = New Dictionary(Of String, Double)

            m_endBalance = 0
            m_initialMargin = 0
            m_marginAdjustment = 0
            m_balanceAdjustment = 0
            m_liquidityAdjustment = 0
            m_creditLine = 0
            m_multiplier = 0

            ' A null or empty accountID falls back to the bridge trader's user ID.
            m_accountNumber = If(Not String.IsNullOrEmpty(accountID), accountID, bridgeTrader.UserID)
            m_baseCurrency = bridgeTrader.BaseCurrency

            m_marginPercentMaintenance = bridgeTrader.MarginPercentMaintenance

            If totals IsNot Nothing Then
                m_creditLine = totals.CreditLine
                m_multiplier = totals.Multiplier
                m_initialMargin = totals.InitialMargin
                m_endBalance = totals.EndBalance
            End If


            Dim AccountNumberDone As Boolean = False

            ' Each item must be an IBTOpenPosition, because the loop variable's type forces that
            ' conversion.
            If positions IsNot Nothing AndAlso positions.Any Then

                For Each p As IBTOpenPosition In positions
                    m_positions.Add(p)

                    m_products.Add(p.Product)

                    ' Only the first position sets the account number and base currency; later
                    ' positions do not change them.
                    If Not AccountNumberDone Then
                        m_accountNumber = p.AccountNumber
                        m_baseCurrency = p.BaseCurrency
                        AccountNumberDone = True
                    End If

                Next
            End If

            ' This runs after the position loop, so the rounding decimals follow the first
            ' position's base currency when there is one.
            m_decimals = DirectCast(bridgeTrader, CBridgeTrader).GetCurrencyDecimals(BaseCurrency)
        End Sub

        ''' <summary>
        ''' Copy constructor used by WithAdjustments. The new instance refers to the same positions
        ''' list and products set as the source, while adjustments start at zero and collateral
        ''' starts empty.
        ''' </summary>
        Private Sub New(source As AccountBalanceInfo)
            m_positions = New List(Of IBTPosition)
            m_products = New HashSet(Of String)

            m_collateral = New Dictionary(Of String, Double)

            m_endBalance = 0
            m_initialMargin = 0
            m_marginAdjustment = 0
            m_balanceAdjustment = 0
            m_liquidityAdjustment = 0
            m_creditLine = 0
            m_multiplier = 0

            m_bridgeTrader = source.m_bridgeTrader

            m_positions = source.m_positions

            m_products = source.m_products

            m_accountNumber = source.AccountNumber
            m_baseCurrency = source.BaseCurrency

            m_decimals = source.m_decimals

            m_marginPercentMaintenance = source.m_marginPercentMaintenance

            m_creditLine = source.CreditLine
            m_endBalance = source.EndBalance
            m_initialMargin = source.m_initialMargin

            m_multiplier = source.Multiplier

        End Sub

        ''' <summary>
        ''' Leaves this instance unchanged. The copy's adjustments replace any values rather than
        ''' adding to them, and the collateral entries are copied into the copy's own dictionary.
        ''' </summary>
        Friend Function WithAdjustments(BalanceAdjustment As Double, LiquidityAdjustment As Double, MarginAdjustment As Double, dicCollateral As Dictionary(Of String, Double)) As IBTAccountBalanceInfo
            Dim rv As New AccountBalanceInfo(Me)

            rv.m_balanceAdjustment = BalanceAdjustment
            rv.m_liquidityAdjustment = LiquidityAdjustment
            rv.m_marginAdjustment = MarginAdjustment


            If dicCollateral IsNot Nothing Then
                For Each kvp As KeyValuePair(Of String, Double) In dicCollateral
                    rv.m_collateral(kvp.Key) = kvp.Value
                Next
            End If

            Return rv
        End Function

        Private ReadOnly Property AccountNumber() As String Implements IBTAccountBalanceInfo.AccountNumber
            Get
                Return m_accountNumber
            End Get
        End Property
        Private m_accountNumber As String

        ''' <summary>
        ''' Example with 2 decimals: m_endBalance 1000 and BalanceAdjustment 50.456 give EndBalance
        ''' 1050.46. m_initialMargin 300 and MarginAdjustment -400 give InitialMargin 0, so
        ''' CashExcess is 1050.46. Math.Round uses round-half-to-even by default.
        ''' </summary>
        Private ReadOnly Property CashExcess() As Double Implements IBTAccountBalanceInfo.CashExcess
            Get
                Return Round(EndBalance - InitialMargin, m_decimals)
            End Get
        End Property

        Private ReadOnly Property CreditLine() As Double Implements IBTAccountBalanceInfo.CreditLine
            Get
                Return m_creditLine
            End Get
        End Property

        Private m_creditLine As Double

        Private ReadOnly Property EndBalance() As Double Implements IBTAccountBalanceInfo.EndBalance
            Get
                ' Only the adjustment is rounded here; the stored balance is added as it is.
                Return m_endBalance + Round(BalanceAdjustment, m_decimals)
            End Get
        End Property
        Private ReadOnly m_endBalance As Double

        Private ReadOnly Property InitialMargin() As Double Implements IBTAccountBalanceInfo.InitialMargin
            Get
                ' A negative margin adjustment can lower the margin to zero but never below it.
                Return Max(0, m_initialMargin + MarginAdjustment)
            End Get
        End Property
        Private ReadOnly m_initialMargin As Double

        Private Function ContainsProduct(Product As String) As Boolean Implements IBTAccountBalanceInfo.ContainsProduct
            Return m_products.Contains(Product)
        End Function
        Private ReadOnly m_positions As List(Of IBTPosition)
        Private ReadOnly m_products As HashSet(Of String)

        ''' <summary>
        ''' Builds a fresh liquidity view over this instance each time it is called.
        ''' </summary>
        Private Function GetCurrentLiquidityInfo() As IAccountLiquidityInfo Implements IBTAccountBalanceInfo.GetCurrentLiquidityInfo
            Return New AccountLiquidityInfo(Me)
        End Function
        Private ReadOnly m_decimals As Integer

        ''' <summary>
        ''' Taken from the bridge trader at construction and passed on unchanged to copies.
        ''' </summary>
        Private ReadOnly m_marginPercentMaintenance As Double

        Private ReadOnly Property Multiplier() As Double Implements IBTAccountBalanceInfo.Multiplier
            Get
                Return m_multiplier
            End Get
        End Property
        Private m_multiplier As Double

        ''' <summary>
        ''' Filled only through WithAdjustments; a freshly constructed instance has no collateral.
        ''' </summary>
        Private ReadOnly m_collateral As Dictionary(Of String, Double)

        Private ReadOnly Property BaseCurrency() As String Implements IBTAccountBalanceInfo.BaseCurrency
            Get
                Return m_baseCurrency
            End Get
        End Property
        Private m_baseCurrency As String

        Private ReadOnly Property MarginAdjustment() As Double Implements IBTAccountBalanceInfo.MarginAdjustment
            Get
                Return m_marginAdjustment
            End Get
        End Property
        Private m_marginAdjustment As Double

        Private ReadOnly Property BalanceAdjustment() As Double Implements IBTAccountBalanceInfo.BalanceAdjustment
            Get
                Return m_balanceAdjustment
            End Get
        End Property
        Private m_balanceAdjustment As Double

        Private ReadOnly Property LiquidityAdjustment() As Double Implements IBTAccountBalanceInfo.LiquidityAdjustment
            Get
                Return m_liquidityAdjustment
            End Get
        End Property
        Private m_liquidityAdjustment As Double
    End Class

End Class
