' Computes an account's balance totals by merging pending orders with the account's stored open
' positions, grouped by product. Open orders become new positions, and non-CloseBy close orders
' are matched to stored positions by open transaction number and replaced by closing positions.
' Stored positions are kept only for products already present, and booked profit is subtracted
' once per product. Per-call dictionaries cache prices, factors, configuration strings, point
' values and mid prices, so each product is fetched once. The summed cost, value and profit are
' applied to the stored balance info through WithTotals.
Option Strict Off
Option Explicit On

Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces
Imports FxBPrices

Partial Public Class CBTAccount
    Implements BridgeTraderInterfaces.IBTAccount

    ''' <summary>
    ''' When product is non-empty, only that product is valued: open orders are priced but not
    ''' added, close orders are not collected, and only stored positions of that product pass the
    ''' filter below. A numeric price replaces the mid price for every product.
    ''' </summary>
    Private Function CalculateBalanceInfo(ByVal currency As String, ByVal account As String, ByVal orders As ArrayList, ByVal skipStoredPositions As Boolean, ByVal product As String, ByVal price As Object) As IBTAccountBalanceInfo
        Dim accountBalance As IBTAccountBalanceInfo = Nothing
        Try
            ' A failed lookup is swallowed and handled the same as having no stored balance.
            accountBalance = BalanceInfo(account)
        Catch ex As Exception
        End Try

        If accountBalance Is Nothing Then
            ' A fresh balance is built only when skipStoredPositions is True and product is empty.
            ' Any other combination with no stored balance returns Nothing.
            If Not skipStoredPositions Or product.Length > 0 Then
                Return Nothing
            End If
            accountBalance = New AccountBalanceInfo(m_btl, account)
        End If

        Dim closeOrders As New Dictionary(Of Long, IOrderClose)
        Dim companyPrices As New Dictionary(Of String, ICompanyPrices)
        Dim productFactors As New Dictionary(Of String, Double)
        Dim productSettings As New Dictionary(Of String, String)
        Dim samValues As New Dictionary(Of String, Double)
        Dim midPrices As New Dictionary(Of String, Double)
        ' Server time is read once so that every position built in this call shares the same
        ' timestamp.
        Dim serverTime As DateTime = m_btl.ServerDateTime()
        Dim totalCost As Double = 0
        Dim totalValue As Double = 0
        Dim positionsByProduct As New Dictionary(Of String, List(Of IBTOpenPosition))
        ' Pre-seeding this key lets stored positions of the product pass the TryGetValue filter
        ' even when no order adds to it.
        If product.Length > 0 Then
            positionsByProduct(product) = New List(Of IBTOpenPosition)
        End If

        If orders IsNot Nothing Then
            For Each order As IOrder In orders
                If TypeOf order Is IOrderClose Then
                    Dim closeOrder As IOrderClose = DirectCast(order, IOrderClose)
                    If closeOrder.OrderType <> BridgeTraderOrderType.CloseBy Then
                        ' Any non-CloseBy close order forces stored positions to be read, even if
                        ' the caller asked to skip them. Entries are keyed by open transaction
                        ' number, so a duplicate number keeps the last order.
                        skipStoredPositions = False
                        If product.Length = 0 Then
                            closeOrders(CLng(closeOrder.OpenTransactionNumber)) = closeOrder
                        End If
                    End If
                ElseIf TypeOf order Is IOrderOpen Then
                    Dim openOrder As IOrderOpen = DirectCast(order, IOrderOpen)
                    ' An empty long name skips the order entirely.
                    Dim symbolProduct As String = DirectCast(m_btl, CBridgeTrader)(openOrder.Symbol).SymbolLongName
                    If symbolProduct.Length > 0 Then
                        Dim prices As ICompanyPrices = LoadProductData(account, symbolProduct, companyPrices, productFactors, productSettings, samValues)
                        Dim openPrice As Double
                        If price IsNot Nothing AndAlso IsNumeric(price) Then
                            openPrice = CDbl(price)
                        Else
                            openPrice = GetMidPrice(symbolProduct, prices.Prices, midPrices)
                        End If
                        If product.Length = 0 Then
                            Dim openPosition As New CBTOpenPosition()
                            ' Indexing these dictionaries is safe because LoadProductData filled
                            ' all of them when it first cached this product's prices.
                            openPosition.InitFromOrder(openOrder, m_btl, symbolProduct, serverTime, productFactors(symbolProduct), productSettings(symbolProduct), samValues(symbolProduct), openPrice)
                            AddOpenPosition(positionsByProduct, openPosition, totalCost, totalValue)
                        End If
                    End If
                End If
            Next
        End If

        Dim bookedProfit As Double = 0
        If Not skipStoredPositions Then
            Dim container As COpenPositionsContainer = OpenPositionsContainer
            If container IsNot Nothing Then
                Dim countedProducts As New HashSet(Of String)
                ' The lock covers both loops, so closes, positions and booked profits come from
                ' one consistent snapshot.
                SyncLock container.SyncRoot
                    For Each pair As KeyValuePair(Of Long, IOrderClose) In closeOrders
                        ' A close order whose transaction has no stored position contributes
                        ' nothing.
                        Dim storedPosition As IBTOpenPosition = container.OpenPosition(pair.Key)
                        If storedPosition IsNot Nothing Then
                            Dim positionProduct As String = storedPosition.Product
                            LoadProductData(account, positionProduct, companyPrices, productFactors, productSettings, samValues)
                            Dim closingPosition As IBTOpenPosition = New CBTOpenPosition()
                            DirectCast(closingPosition, CBTOpenPosition).InitFromClose(pair.Value, storedPosition, m_btl, serverTime, productFactors(positionProduct), productSettings(positionProduct))
                            AddOpenPosition(positionsByProduct, closingPosition, totalCost, totalValue)
                        End If
                    Next

                    ' Positions are limited to this account and to products that already have an
                    ' entry. Stored positions of products with no pending order or requested
                    ' product are therefore ignored.
                    For Each position As IBTOpenPosition In container.GetPositions().Where(Function(p) p.AccountNumber = account)
                        Dim orderNumber As Long = position.OrderNumber
                        Dim positionProduct As String = position.Product
                        Dim productPositions As List(Of IBTOpenPosition) = Nothing
                        If positionsByProduct.TryGetValue(positionProduct, productPositions) Then
                            ' A position being closed is left out because its closing replacement
                            ' was already added above.
                            If Not closeOrders.ContainsKey(orderNumber) Then
                                productPositions.Add(position)
                            End If
                            ' HashSet.Add returns False on repeats, so each product's booked
                            ' profit is added once. A missing key leaves productBooked at 0.
                            If countedProducts.Add(positionProduct) Then
                                Try
                                    Dim productBooked As Double
                                    container.BookedProfits().TryGetValue(New CAccountProductKey(account, positionProduct), productBooked)
                                    bookedProfit += productBooked
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    Next
                End SyncLock
            End If
        End If

        Dim totalProfit As Double = 0
        Dim productProfits As New Dictionary(Of String, Double)
        ' Each product's profit comes from CalculateMargin at its mark price. For example, profits
        ' of 10 and -4 with booked profit 3 give a reported profit of 3.
        For Each pair As KeyValuePair(Of String, List(Of IBTOpenPosition)) In positionsByProduct
            Dim pairProduct As String = pair.Key
            Dim pairPositions As IEnumerable(Of IBTOpenPosition) = pair.Value
            Dim prices As ICompanyPrices = GetCompanyPrices(pairProduct, account, companyPrices)
            Dim markPrice As Double
            If price IsNot Nothing AndAlso IsNumeric(price) Then
                markPrice = CDbl(price)
            Else
                markPrice = GetMidPrice(pairProduct, prices.Prices, midPrices)
            End If
            Dim profit As Double = CalculateMargin(currency, pairPositions, prices, markPrice)
            totalProfit += profit
            productProfits(pairProduct) = profit
        Next

        ' The cast assumes the balance object is an AccountBalanceInfo, including one returned by
        ' BalanceInfo.
        Return DirectCast(accountBalance, AccountBalanceInfo).WithTotals(totalCost, totalValue, totalProfit - bookedProfit, productProfits)
    End Function

    ''' <summary>
    ''' Adds the position to its product's list and accumulates cost and value into the caller's
    ''' running totals through ByRef.
    ''' </summary>
    Private Shared Sub AddOpenPosition(ByVal positionsByProduct As Dictionary(Of String, List(Of IBTOpenPosition)), ByVal position As IBTOpenPosition, ByRef totalCost As Double, ByRef totalValue As Double)
        modBridgeTraderHelper.AddToCollection(Of String, IBTOpenPosition)(positionsByProduct, position.Product, position)
        totalCost = totalCost + position.Cost
        totalValue = totalValue + position.Value
    End Sub

    ''' <summary>
    ''' Caching is keyed on pricesCache alone, so the factor, configuration and point-value
    ''' dictionaries are filled only on the first call per product. CInt(account) throws for a
    ''' non-numeric account.
    ''' </summary>
    Private Function LoadProductData(ByVal account As String, ByVal product As String, ByVal pricesCache As Dictionary(Of String, ICompanyPrices), ByVal factors As Dictionary(Of String, Double), ByVal settingStrings As Dictionary(Of String, String), ByVal samValues As Dictionary(Of String, Double)) As ICompanyPrices
        Dim configValue As String
        Dim prices As ICompanyPrices = Nothing
        If Not pricesCache.TryGetValue(product, prices) Then
            prices = GetCompanyPrices(product, account, pricesCache)
            configValue = m_btl.RemotingClient.Configuration().GetConfigurationString(CInt(account), product, "", "", "")
            settingStrings(product) = configValue
            factors(product) = GetProductFactor(product, configValue)
            samValues(product) = prices.Settings.GetSAMData(SAMDataValues.PointValue)
        End If
        Return prices
    End Function

    ''' <summary>
    ''' Returns Nothing when product is empty or no cache is given. Fetch failures and a Nothing
    ''' result are raised as exceptions, and successful results are stored in the cache.
    ''' </summary>
    Private Function GetCompanyPrices(ByVal product As String, ByVal account As String, ByVal pricesCache As Dictionary(Of String, ICompanyPrices)) As ICompanyPrices
        Dim prices As ICompanyPrices = Nothing
        If Not String.IsNullOrEmpty(product) AndAlso pricesCache IsNot Nothing Then
            If Not pricesCache.TryGetValue(product, prices) Then
                Try
                    prices = DirectCast(m_btl, CBridgeTrader).BTConnector.AccountCompanyPrices(account, product)
                Catch ex As Exception
                    ' The original error is kept as the inner exception.
                    Throw New Exception("", ex)
                End Try
                If prices Is Nothing Then
                    Throw New Exception("" & account)
                End If
                pricesCache(product) = prices
            End If
        End If
        Return prices
    End Function

    ''' <summary>
    ''' Returns the average of bid and ask, cached per product. For example, bid 1.2000 and ask
    ''' 1.2002 give 1.2001.
    ''' </summary>
    Private Shared Function GetMidPrice(ByVal product As String, ByVal prices As IPrices, ByVal midPrices As Dictionary(Of String, Double)) As Double
        ' Double.MinValue is returned unchanged when product is empty or midPrices is Nothing.
        Dim midPrice As Double = Double.MinValue
        Dim pricesImpl As CPrices
        If Not String.IsNullOrEmpty(product) AndAlso midPrices IsNot Nothing Then
            If Not midPrices.TryGetValue(product, midPrice) Then
                Try
                    ' Prices that are not a CPrices make the cast fail, and the failure is
                    ' rethrown with the product appended.
                    pricesImpl = DirectCast(prices, CPrices)
                    midPrice = (pricesImpl.GetPriceFromSource(PriceValueTypes.Bid, True, True, False) + pricesImpl.GetPriceFromSource(PriceValueTypes.Ask, True, True, False)) / 2
                Catch ex As Exception
                    Throw New Exception("" & product, ex)
                End Try
                midPrices(product) = midPrice
            End If
        End If
        Return midPrice
    End Function
End Class
