' Summarises the filled open positions of one product, base currency and transaction type,
' optionally narrowed to one option type and one book. The constructor filters the caller's
' positions into three lists: all, buy and sell. Quantity, premium, cost, average strike and
' days-to-expire figures are worked out once, under a lock, by _calculate on the first read of any
' property that calls it, and are then cached. Offset premium, PnL, unrealized value, greek and
' volatility totals are summed from the lists on every read, so they follow later changes to the
' positions while the cached figures do not. Composite properties combine both kinds.
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces

Public Class CBTAccountProductSummary
    Implements IBTAccountProductSummary

    ''' <summary>
    ''' mOpenAll holds every position that passed the constructor filter, and the buy and sell lists
    ''' split it by side. A position that is neither buy nor sell stays only in mOpenAll, so it
    ''' counts in the all-position totals but in neither side's totals.
    ''' </summary>
    Private mOpenAll As List(Of IBTPosition)
    Private mOpenBuy As List(Of IBTPosition)
    Private mOpenSell As List(Of IBTPosition)

    ''' <summary>
    ''' These are filled only by _calculate, so read them through properties that call it first.
    ''' </summary>
    Private mTotalOpenPremiumBuy As Double
    Private mTotalOpenPremiumSell As Double
    Private mAverageBuy As Double
    Private mAverageSell As Double
    ''' <summary>
    ''' Lot counts are plain sums of Quantity, while the TotalQuantity fields weight by
    ''' ContractSize: 3 lots of size 100 give 3 and 300.
    ''' </summary>
    Private mQuantityBuy As Long
    Private mQuantitySell As Long
    Private mTotalQuantityBuy As Double
    Private mTotalQuantitySell As Double
    Private mTotalOpenCostBuy As Double
    Private mTotalOpenCostSell As Double
    Private mAverageStrike As Double
    Private mAverageDaysToExpire As Double

    ''' <summary>
    ''' mLock serialises _calculate, and mCalculated stops it from running more than once.
    ''' </summary>
    Private mLock As Object
    Private mCalculated As Boolean

    ''' <summary>
    ''' Passing Nothing for option type and book makes those two checks accept every position.
    ''' </summary>
    Public Sub New(ByRef ps As List(Of IBTPosition), ByVal baseSymbol As String, ByVal mainSymbol As String, ByVal txnType As BridgeTraderTxnTypes)
        Me.New(ps, baseSymbol, mainSymbol, txnType, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The lists are new and the input list is only read, so positions added to ps afterwards are
    ''' not seen by this summary.
    ''' </summary>
    Public Sub New(ByRef ps As List(Of IBTPosition), ByVal baseSymbol As String, ByVal mainSymbol As String, ByVal txnType As BridgeTraderTxnTypes, ByVal optionType As BridgeTraderOptionType?, ByVal bookType As BridgeTraderBookType?)
        ' fill the array with data
        mOpenAll = New List(Of IBTPosition)
        mOpenBuy = New List(Of IBTPosition)
        mOpenSell = New List(Of IBTPosition)


        mLock = New Object
        mCalculated = False

        ' The loop variable is typed IBTOpenPosition, so an element that does not implement it
        ' raises InvalidCastException here.
        For Each p As IBTOpenPosition In ps
            ' Positions with OrderNumber 0 are skipped before any other test.
            If (p.OrderNumber <> 0) Then
                ' filter stuff here
                If (p.TransactionType = txnType) Then
                    If (p.Product = mainSymbol) Then
                        If (p.isFilled) Then
                            ' and dont sum it if the book is set and does not match the position
                            If (bookType Is Nothing OrElse bookType.Value = p.Book) Then
                                ' Once an option type is given, only a put for bdeOptionPut or a
                                ' call for bdeOptionCall passes, so a position that is neither put
                                ' nor call is excluded.
                                If (optionType Is Nothing OrElse (optionType IsNot Nothing AndAlso ((p.isPut = True AndAlso optionType.Value = BridgeTraderOptionType.bdeOptionPut) OrElse (p.isCall = True AndAlso optionType.Value = BridgeTraderOptionType.bdeOptionCall)))) Then
                                    If (p.BaseCurrency = baseSymbol) Then
                                        mOpenAll.Add(p)
                                        ' After this filter every kept position shares the
                                        ' product, base currency and transaction type, which the
                                        ' first-element properties at the end rely on.
                                        If (p.isBuy) Then
                                            mOpenBuy.Add(p)
                                        ElseIf (p.isSell) Then
                                            mOpenSell.Add(p)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Zeroes the cached fields and then makes a single pass over mOpenAll. Example: buy 2 lots of
    ''' size 100 filled at 1.5 with strike 1.10, and sell 1 lot of size 100 filled at 2.0 with
    ''' strike 1.20. This gives a buy premium of 300 over a quantity of 200 (average 1.5), a sell
    ''' premium of 200 over 100 (average 2.0), and an average strike of (220+120)/300 ≈ 1.1333.
    ''' </summary>
    Private Sub _calculate()
        SyncLock mLock
            ' The flag is checked inside the lock, so a thread that waited for the first run
            ' returns without recalculating.
            If (mCalculated) Then
                Return
            End If

            mTotalQuantityBuy = 0
            mTotalQuantitySell = 0
            mQuantityBuy = 0
            mQuantitySell = 0
            mTotalOpenCostBuy = 0
            mTotalOpenCostSell = 0
            mTotalOpenPremiumBuy = 0
            mTotalOpenPremiumSell = 0
            mAverageStrike = 0
            mAverageDaysToExpire = 0


            ' These are the quantity-weighted sums for strike and days to expire, divided by the
            ' combined weighted quantity after the loop.
            Dim tstr As Double = 0
            Dim tdte As Double = 0

            For Each p As IBTOpenPosition In mOpenAll
                tstr += p.Strike * p.Quantity * p.ContractSize
                ' DaysToExpire is reached through a cast to CBTOpenPosition, so any other
                ' IBTOpenPosition implementation throws InvalidCastException here.
                tdte += DirectCast(p, CBTOpenPosition).DaysToExpire() * p.Quantity * p.ContractSize
                If (p.isBuy) Then
                    mTotalOpenPremiumBuy += p.Filled * p.Quantity * p.ContractSize
                    mQuantityBuy += p.Quantity
                    mTotalQuantityBuy += p.Quantity * p.ContractSize
                    ' Cost is added as each position reports it, with no quantity or contract-size
                    ' weighting.
                    mTotalOpenCostBuy += p.Cost
                ElseIf (p.isSell) Then
                    mTotalOpenPremiumSell += p.Filled * p.Quantity * p.ContractSize
                    mQuantitySell += p.Quantity
                    mTotalQuantitySell += p.Quantity * p.ContractSize
                    mTotalOpenCostSell += p.Cost
                End If
            Next

            ' The zero guards leave an average at 0 when a side has no quantity, instead of
            ' dividing by zero.
            If (mTotalQuantityBuy > 0) Then
                mAverageBuy = mTotalOpenPremiumBuy / mTotalQuantityBuy
            Else
                mAverageBuy = 0
            End If

            If (mTotalQuantitySell > 0) Then
                mAverageSell = mTotalOpenPremiumSell / mTotalQuantitySell
            Else
                mAverageSell = 0
            End If

            ' With no weighted quantity at all, both averages keep the 0 set by the reset above.
            If (mTotalQuantityBuy + mTotalQuantitySell > 0) Then
                mAverageStrike = tstr / (mTotalQuantityBuy + mTotalQuantitySell)
                mAverageDaysToExpire = tdte / (mTotalQuantityBuy + mTotalQuantitySell)
            End If

            ' The flag is set last, so an exception thrown part-way through leaves it False and
            ' the next read recalculates.
            mCalculated = True
        End SyncLock

    End Sub

    Public ReadOnly Property TotalOpenPremiumBuy As Double Implements IBTAccountProductSummary.TotalOpenPremiumBuy
        Get
            _calculate()
            Return mTotalOpenPremiumBuy
        End Get
    End Property


    Public ReadOnly Property TotalOpenPremiumSell As Double Implements IBTAccountProductSummary.TotalOpenPremiumSell
        Get
            _calculate()

            Return mTotalOpenPremiumSell
        End Get
    End Property

    ''' <summary>
    ''' Both parts call _calculate, but only the first call does any work.
    ''' </summary>
    Public ReadOnly Property TotalOpenPremium As Double Implements IBTAccountProductSummary.TotalOpenPremium
        Get
            Return TotalOpenPremiumBuy + TotalOpenPremiumSell
        End Get
    End Property

    ''' <summary>
    ''' Weighted the same way as the open premium (price × Quantity × ContractSize), so the two
    ''' totals can be compared directly.
    ''' </summary>
    Public ReadOnly Property TotalOffsetPremiumBuy As Double Implements IBTAccountProductSummary.TotalOffsetPremiumBuy
        Get
            ' Note: no need to calculate here, we call the open positions which are calculated
            Dim total As Double = 0

            For Each p As IBTOpenPosition In Me.mOpenBuy
                total += p.Offset * p.Quantity * p.ContractSize
            Next

            Return total
        End Get
    End Property

    Public ReadOnly Property TotalOffsetPremiumSell As Double Implements IBTAccountProductSummary.TotalOffsetPremiumSell
        Get
            ' Note: no need to calculate here, we call the open positions which are calculated
            Dim total As Double = 0

            For Each p As IBTOpenPosition In Me.mOpenSell
                total += p.Offset * p.Quantity * p.ContractSize
            Next

            Return total
        End Get
    End Property


    Public ReadOnly Property TotalOffsetPremium As Double Implements IBTAccountProductSummary.TotalOffsetPremium
        Get
            Return TotalOffsetPremiumBuy + TotalOffsetPremiumSell
        End Get
    End Property

    Public ReadOnly Property NetOffsetPremium As Double Implements IBTAccountProductSummary.NetOffsetPremium
        Get
            Return TotalOffsetPremiumBuy - TotalOffsetPremiumSell
        End Get
    End Property

    ''' <summary>
    ''' The buy and sell nets use opposite orders. With a buy open of 300 and offset of 350 (net
    ''' 50), and a sell open of 200 and offset of 150 (net 50), NetPremium is 50 - 50 = 0.
    ''' </summary>
    Public ReadOnly Property NetPremiumBuy As Double Implements IBTAccountProductSummary.NetPremiumBuy
        Get
            Return TotalOffsetPremiumBuy - TotalOpenPremiumBuy
        End Get
    End Property

    Public ReadOnly Property NetPremiumSell As Double Implements IBTAccountProductSummary.NetPremiumSell
        Get
            Return TotalOpenPremiumSell - TotalOffsetPremiumSell
        End Get
    End Property

    Public ReadOnly Property NetOpenPremium As Double Implements IBTAccountProductSummary.NetOpenPremium
        Get
            Return Me.TotalOpenPremiumBuy - Me.TotalOpenPremiumSell
        End Get
    End Property

    Public ReadOnly Property NetPremium As Double Implements IBTAccountProductSummary.NetPremium
        Get
            Return NetPremiumBuy - NetPremiumSell
        End Get
    End Property

    ''' <summary>
    ''' These are in contract-size-weighted units, not lots; use Quantity for lot counts.
    ''' </summary>
    Public ReadOnly Property TotalQuantity As Double Implements IBTAccountProductSummary.TotalQuantity
        Get
            Return Me.TotalQuantityBuy + Me.TotalQuantitySell
        End Get
    End Property

    Public ReadOnly Property NetTotalQuantity As Double Implements IBTAccountProductSummary.NetTotalQuantity
        Get
            Return Me.TotalQuantityBuy - Me.TotalQuantitySell
        End Get
    End Property

    Public ReadOnly Property TotalQuantityBuy As Double Implements IBTAccountProductSummary.TotalQuantityBuy
        Get
            _calculate()
            Return Me.mTotalQuantityBuy
        End Get
    End Property

    Public ReadOnly Property TotalQuantitySell As Double Implements IBTAccountProductSummary.TotalQuantitySell
        Get
            _calculate()
            Return Me.mTotalQuantitySell
        End Get
    End Property

    Public ReadOnly Property AverageBuy As Double Implements IBTAccountProductSummary.AverageBuy
        Get
            _calculate()
            Return mAverageBuy
        End Get
    End Property

    Public ReadOnly Property AverageSell As Double Implements IBTAccountProductSummary.AverageSell
        Get
            _calculate()
            Return mAverageSell
        End Get
    End Property

    ''' <summary>
    ''' This is the difference of the two side averages, each taken over its own side's weighted
    ''' quantity.
    ''' </summary>
    Public ReadOnly Property NetAverageFill As Double Implements IBTAccountProductSummary.NetAverageFill
        Get
            Return AverageBuy - AverageSell
        End Get
    End Property

    Public ReadOnly Property TotalOpenCostBuy As Double Implements IBTAccountProductSummary.TotalOpenCostBuy
        Get
            _calculate()
            Return mTotalOpenCostBuy
        End Get
    End Property

    Public ReadOnly Property TotalOpenCostSell As Double Implements IBTAccountProductSummary.TotalOpenCostSell
        Get
            _calculate()
            Return mTotalOpenCostSell
        End Get
    End Property

    ''' <summary>
    ''' Absolute values stop opposite-signed costs from cancelling. Costs of -500 and 300 give 800
    ''' here but -200 from NetCost.
    ''' </summary>
    Public ReadOnly Property TotalOpenCost As Double Implements IBTAccountProductSummary.TotalOpenCost
        Get
            Return Math.Abs(TotalOpenCostBuy) + Math.Abs(TotalOpenCostSell)
        End Get
    End Property

    Public ReadOnly Property NetCost As Double Implements IBTAccountProductSummary.NetCost
        Get
            Return Me.TotalOpenCostBuy + Me.TotalOpenCostSell
        End Get
    End Property

    ''' <summary>
    ''' The PnL totals are summed fresh on each read and are not cached by _calculate.
    ''' </summary>
    Public ReadOnly Property NetPNL As Double Implements IBTAccountProductSummary.NetPNL
        Get
            Dim total As Double = 0

            For Each p As IBTOpenPosition In Me.mOpenAll
                total += p.PnL
            Next

            Return total
        End Get
    End Property

    Public ReadOnly Property NetPNLBuy As Double Implements IBTAccountProductSummary.NetPNLBuy
        Get
            Dim total As Double = 0

            For Each p As IBTOpenPosition In Me.mOpenBuy
                total += p.PnL
            Next

            Return total
        End Get
    End Property

    Public ReadOnly Property NetPNLSell As Double Implements IBTAccountProductSummary.NetPNLSell
        Get
            Dim total As Double = 0

            For Each p As IBTOpenPosition In Me.mOpenSell
                total += p.PnL
            Next

            Return total
        End Get
    End Property

    ''' <summary>
    ''' Unrealized values are summed per side, unweighted, on each read.
    ''' </summary>
    Public ReadOnly Property TotalUnrealizedValueBuy As Double Implements IBTAccountProductSummary.TotalUnrealizedValueBuy
        Get
            Dim total As Double = 0

            For Each p As IBTOpenPosition In Me.mOpenBuy
                total += p.Value
            Next

            Return total
        End Get
    End Property

    Public ReadOnly Property TotalUnrealizedValueSell As Double Implements IBTAccountProductSummary.TotalUnrealizedValueSell
        Get
            Dim total As Double = 0

            For Each p As IBTOpenPosition In Me.mOpenSell
                total += p.Value
            Next

            Return total
        End Get
    End Property

    Public ReadOnly Property NetUnrealizedValue As Double Implements IBTAccountProductSummary.NetUnrealizedValue
        Get
            Return Me.TotalUnrealizedValueBuy - Me.TotalUnrealizedValueSell
        End Get
    End Property

    ''' <summary>
    ''' Each position's greek is added as reported, without quantity weighting, and includes
    ''' positions that are in neither side list.
    ''' </summary>
    Public Function TotalGreek(ByVal greekType As GreekValueTypes) As Double Implements IBTAccountProductSummary.TotalGreek
        Dim t As Double

        For Each p As IBTOpenPosition In Me.mOpenAll
            t += p.GreekData(greekType)
        Next

        Return t
    End Function

    ''' <summary>
    ''' Divides by the contract-size-weighted TotalQuantity and returns 0 when there is no quantity.
    ''' </summary>
    Public Function AverageGreek(ByVal greekType As GreekValueTypes) As Double Implements IBTAccountProductSummary.AverageGreek
        Dim t As Double = Me.TotalGreek(greekType)

        If (Me.TotalQuantity > 0) Then
            Return t / Me.TotalQuantity
        End If

        Return 0
    End Function

    Public ReadOnly Property AverageStrike As Double Implements IBTAccountProductSummary.AverageStrike
        Get
            _calculate()
            Return Me.mAverageStrike
        End Get
    End Property

    Public ReadOnly Property AverageDaysToExpire As Double Implements IBTAccountProductSummary.AverageDaysToExpire
        Get
            _calculate()
            Return mAverageDaysToExpire
        End Get
    End Property

    ''' <summary>
    ''' The volatility is weighted by Quantity × ContractSize and divided by TotalQuantity. It uses
    ''' the same cast as DaysToExpire, so it carries the same cast requirement.
    ''' </summary>
    Public ReadOnly Property AverageOffsetVolatility As Double Implements IBTAccountProductSummary.AverageOffsetVolatility
        Get
            Dim tq As Double = 0

            For Each p As IBTOpenPosition In Me.mOpenAll
                tq += DirectCast(p, CBTOpenPosition).OffsetVolatility() * p.Quantity * p.ContractSize
            Next
            If (Me.TotalQuantity > 0) Then
                Return tq / Me.TotalQuantity
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' The first position stands for all of them, because the filter fixed the product; with no
    ''' positions this returns an empty string.
    ''' </summary>
    Public ReadOnly Property Product As String Implements IBTAccountProductSummary.Product
        Get
            If (Me.mOpenAll.Count > 0) Then
                Return Me.mOpenAll.First.Product
            End If

            Return ""
        End Get
    End Property

    ''' <summary>
    ''' The Long lot count is widened to Double to match the interface.
    ''' </summary>
    Public ReadOnly Property QuantityBuy As Double Implements IBTAccountProductSummary.QuantityBuy
        Get
            _calculate()
            Return Me.mQuantityBuy
        End Get
    End Property

    Public ReadOnly Property QuantitySell As Double Implements IBTAccountProductSummary.QuantitySell
        Get
            _calculate()
            Return Me.mQuantitySell
        End Get
    End Property

    Public ReadOnly Property Quantity As Double Implements IBTAccountProductSummary.Quantity
        Get
            Return Me.QuantityBuy + Me.QuantitySell
        End Get
    End Property

    Public ReadOnly Property NetQuantity As Double Implements IBTAccountProductSummary.NetQuantity
        Get
            Return Me.QuantityBuy - Me.QuantitySell
        End Get
    End Property

    ''' <summary>
    ''' With no positions, Nothing yields the enum's zero value rather than the filter's txnType.
    ''' </summary>
    Public ReadOnly Property TransactionType As BridgeTraderTxnTypes Implements IBTAccountProductSummary.TransactionType
        Get
            If (Me.mOpenAll.Count > 0) Then
                Return Me.mOpenAll.First.TransactionType
            End If

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property BaseCurrency As String Implements IBTAccountProductSummary.BaseCurrency
        Get
            If (Me.mOpenAll.Count > 0) Then
                Return Me.mOpenAll.First.BaseCurrency
            End If

            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Only the first position's rate is used; with no positions this returns 0.
    ''' </summary>
    Public ReadOnly Property OffsetExchangeRate As Double Implements IBTAccountProductSummary.OffsetExchangeRate
        Get
            If (Me.mOpenAll.Count > 0) Then
                Return DirectCast(Me.mOpenAll.First, IBTOpenPosition).OffsetExchangeRate()
            End If

            Return 0
        End Get
    End Property
End Class
