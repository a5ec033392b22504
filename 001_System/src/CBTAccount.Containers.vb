Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

Partial Public Class CBTAccount

    Partial Private Class COpenPositionsContainer

        ''' <summary>
        ''' Exposes LockObject so that callers can lock on the same object around their reads and
        ''' updates of the container's indexes.
        ''' </summary>
        Public ReadOnly Property SyncRoot As Object
            Get
                Return LockObject
            End Get
        End Property

        ''' <summary>
        ''' Returns the live account index itself. Each list holds the positions ImportFromXml added
        ''' for that account, and RemoveAccounts drops whole entries, so changes made through this
        ''' dictionary change the container.
        ''' </summary>
        Public ReadOnly Property Positions As Dictionary(Of String, List(Of IBTPosition))
            Get
                Return m_positionsByAccount
            End Get
        End Property

        ''' <summary>
        ''' Nothing before any import, the first position's base currency while every import agrees
        ''' with it, and an empty string once two base currencies have been seen.
        ''' </summary>
        Public ReadOnly Property Currency As String
            Get
                Return m_currency
            End Get
        End Property

        ''' <summary>
        ''' Returns the live account collection, so the result shows later imports and removals.
        ''' </summary>
        Public Function GetAllAccounts() As IEnumerable(Of String)
            Return m_accountNumbers
        End Function

        ''' <summary>
        ''' Holds accounts whose first imported position had isDemo set, plus accounts copied over
        ''' as demo by ForAccount.
        ''' </summary>
        Public Function GetDemoAccounts() As IEnumerable(Of String)
            Return m_demoAccountNumbers
        End Function

        ''' <summary>
        ''' Except is deferred and drops duplicates, so the difference is worked out when the result
        ''' is enumerated. Example: accounts A, B and C, with B a demo account, give A and C.
        ''' </summary>
        Public Function GetProdAccounts() As IEnumerable(Of String)
            Return m_accountNumbers.Except(m_demoAccountNumbers)
        End Function

        Public Function ContainsAccount(ByVal accountNumber As String) As Boolean
            Return m_accountNumbers.Contains(accountNumber)
        End Function

        ''' <summary>
        ''' Includes positions whose order number is 0, which the parameterless GetPositions leaves
        ''' out.
        ''' </summary>
        Public Function GetAllPositions() As IEnumerable(Of IBTPosition)
            Return m_allPositions
        End Function

        ''' <summary>
        ''' Keeps only IBTOpenPosition items with a non-zero order number. These are the same
        ''' positions that RemoveAccounts takes out of the order index and the counters.
        ''' </summary>
        Public Function GetPositions() As IEnumerable(Of IBTOpenPosition)
            Return m_allPositions.OfType(Of IBTOpenPosition)().Where(Function(p) p.OrderNumber <> 0)
        End Function

        ''' <summary>
        ''' Returns Nothing, not an empty sequence, for an unknown account. GetBalanceInfo and the
        ''' overload that takes a list of accounts both handle that case.
        ''' </summary>
        Public Function GetPositions(ByVal accountNumber As String) As IEnumerable(Of IBTPosition)
            Dim r As List(Of IBTPosition) = Nothing
            m_positionsByAccount.TryGetValue(accountNumber, r)
            Return r
        End Function

        Public Function GetPositions(ByVal accountNumbers As IEnumerable(Of String)) As IEnumerable(Of IBTPosition)
            ' An unknown account adds nothing instead of a null. An account listed twice yields
            ' its positions twice. The sequence is lazy, so it reads the index only when
            ' enumerated.
            Return accountNumbers.SelectMany(Function(a) If(GetPositions(a), Enumerable.Empty(Of IBTPosition)()))
        End Function

        Public Function GetAllPositionsByAccount(ByVal accountNumbers As IEnumerable(Of String)) As IEnumerable(Of IBTPosition)
            ' A null filter means every position, including those whose order number is 0.
            If accountNumbers Is Nothing Then Return m_allPositions
            Return GetPositions(accountNumbers)
        End Function

        Public Function GetAllPositionsByProduct(ByVal products As IEnumerable(Of String)) As IEnumerable(Of IBTPosition)
            If products Is Nothing Then Return m_allPositions
            ' Product names are trimmed before the comparison, as ImportFromXml does for its
            ' product keys, so a filter entry must also be trimmed to match.
            Return m_allPositions.Where(Function(p) products.Contains(p.Product.Trim))
        End Function

        ''' <summary>
        ''' A missing order number, or a position that is not an IBTOpenPosition, gives Nothing.
        ''' ImportFromXml overwrites this index, so a repeated order number returns the position
        ''' imported last.
        ''' </summary>
        Public Function OpenPosition(ByVal orderNumber As Long) As IBTOpenPosition
            Dim p As IBTPosition = Nothing
            m_positionsByOrderNumber.TryGetValue(orderNumber, p)
            Return TryCast(p, IBTOpenPosition)
        End Function

        ''' <summary>
        ''' Builds a new list on each call, so callers can change it without touching the container.
        ''' </summary>
        Public Function AllPositions() As List(Of IBTOpenPosition)
            Return m_allPositions.OfType(Of IBTOpenPosition)().ToList()
        End Function

        ''' <summary>
        ''' Returns the live list of group positions, built from positions whose group order number
        ''' is above 0, with their quantities summed at import.
        ''' </summary>
        Public Function OpenPositions() As List(Of IBTOpenPosition)
            Return m_groupPositions
        End Function

        ''' <summary>
        ''' The keys are the trimmed product names counted by ImportFromXml and RemoveAccounts
        ''' through modBridgeTraderHelper.
        ''' </summary>
        Public Function Instruments() As IEnumerable(Of String)
            Return m_instrumentCounts.Keys
        End Function

        Public Function SpotInstruments() As IEnumerable(Of String)
            Return m_spotInstrumentCounts.Keys
        End Function

        Public Function OptionInstruments() As IEnumerable(Of String)
            Return m_optionInstrumentCounts.Keys
        End Function

        ''' <summary>
        ''' The keys the balance summaries go by (the ISOCode keys of the position and balance indexes): one per
        ''' account, whose report rows (an order-number-0 row alone for an account without positions) carry its totals.
        ''' </summary>
        Public Function Currencies() As IEnumerable(Of String)
            Return m_positionsByAccount.Keys
        End Function

        Public Function CurrencyBalance(ByVal currencyCode As String) As IBTAccountBalanceInfo
            ' Forwards to GetBalanceInfo, so the code is used as an account number. A cached
            ' summary is returned whenever one exists.
            Return GetBalanceInfo(currencyCode)
        End Function

        Public Function BookedProfits() As Dictionary(Of CAccountProductKey, Double)
            ' Returns the live map of margins per account and product. For each pair it holds the
            ' first margin seen, parsed before the position's product_margin was cleared.
            Return m_productMargins
        End Function

        ''' <summary>
        ''' Gives Nothing for an account with no imported position, and ForAccount copies that
        ''' Nothing as the new container's entry.
        ''' </summary>
        Public Function GetBalanceTotals(ByVal accountNumber As String) As BalanceTotals
            Dim t As BalanceTotals = Nothing
            m_balanceTotalsByAccount.TryGetValue(accountNumber, t)
            Return t
        End Function

        ''' <summary>
        ''' Builds a new container by importing each position again, so the copy gets its own
        ''' indexes, counters and group positions, while the position objects themselves are shared
        ''' and altered again by ImportFromXml. The totals are set before the import, so the
        ''' ContainsKey check in ImportFromXml finds the account and keeps the copied totals.
        ''' </summary>
        Public Function ForAccount(ByVal positions As IEnumerable(Of IBTPosition)) As COpenPositionsContainer
            Dim c As New COpenPositionsContainer(m_bridgeTrader)
            If positions IsNot Nothing Then
                For Each p As IBTPosition In positions
                    ' The import cleared the totals and demo flag on the position; they are carried over from here.
                    c.m_balanceTotalsByAccount(p.AccountNumber) = GetBalanceTotals(p.AccountNumber)
                    ' Demo status can only come from the source container, because the position's
                    ' demo flag was set to zero at its first import.
                    If m_demoAccountNumbers.Contains(p.AccountNumber) Then c.m_demoAccountNumbers.Add(p.AccountNumber)
                    c.ImportFromXml(p)
                Next
            End If
            Return c
        End Function
    End Class

    ''' <summary>
    ''' Pairs a request date and a coverage with an empty positions container for the same bridge
    ''' trader. All three fields are fixed in the constructor.
    ''' </summary>
    Private Class ClosedPositionsContainer
        Public ReadOnly RequestDate As Date
        Public ReadOnly Coverage As BridgeTraderReportCoverages
        Public ReadOnly Positions As COpenPositionsContainer

        Public Sub New(ByVal requestDate As Date, ByVal coverage As BridgeTraderReportCoverages, ByVal btl As IBridgeTrader)
            Me.RequestDate = requestDate
            Me.Coverage = coverage
            Positions = New COpenPositionsContainer(btl)
        End Sub
    End Class

    Private Class BackgroundUpdateArgType
        Public ReadOnly reloadAllAccounts As Boolean
        Public ReadOnly reloadReason As String

        Public Sub New(ByVal reloadAll As Boolean, ByVal reason As String)
            reloadAllAccounts = reloadAll
            reloadReason = reason
        End Sub
    End Class

    Private Enum PositionFilterType
        Account
        Product
    End Enum

    Private Enum PositionGrouping
        Account
        Product
    End Enum

    ''' <summary>
    ''' Value and ExpiresAt are public and unguarded; nothing here compares ExpiresAt with the
    ''' current time.
    ''' </summary>
    Private Class CachedValue
        Public Value As Double
        Public ExpiresAt As DateTime
    End Class

    Private Class PositionGroup
        Public ReadOnly Positions As New List(Of IBTPosition)
    End Class

    ''' <summary>
    ''' As a structure used as a dictionary key, two keys with the same currency and expiration date
    ''' are equal under default value equality.
    ''' </summary>
    Private Structure ExposureKey
        Public Currency As String
        Public ExpirationDate As Date
    End Structure

    Partial Private Class PositionSnapshot
        Private ReadOnly m_bridgeTrader As IBridgeTrader
        Private m_accountCurrency As String
        ''' <summary>
        ''' Keyed by order number, so a later position with the same number replaces the earlier one
        ''' here while both stay in the lists.
        ''' </summary>
        Private ReadOnly m_positionsById As New Dictionary(Of Long, IBTPosition)
        Private ReadOnly m_productPositions As New List(Of IBTPosition)
        Private ReadOnly m_accountPositions As New List(Of IBTPosition)
        Private ReadOnly m_openPositions As New List(Of IBTOpenPosition)
        Private ReadOnly m_positionsByAccount As New Dictionary(Of String, List(Of IBTPosition))
        Private ReadOnly m_positionsByProduct As New Dictionary(Of String, List(Of IBTPosition))
        Private ReadOnly m_positionGroups As New Dictionary(Of String, PositionGroup)
        Private ReadOnly m_accountSummaries As New Dictionary(Of String, IBTAccountProductSummary)
        Private ReadOnly m_productSummaries As New Dictionary(Of String, IBTAccountProductSummary)
        Private ReadOnly m_currencySummaries As New Dictionary(Of String, IBTAccountProductSummary)
        Private ReadOnly m_accountNumbers As New HashSet(Of String)
        Private ReadOnly m_productNames As New HashSet(Of String)
        Private ReadOnly m_exposures As New Dictionary(Of ExposureKey, Double)

        Public Sub New(ByVal bridgeTrader As IBridgeTrader)
            m_bridgeTrader = bridgeTrader
        End Sub

        ''' <summary>
        ''' Unlike ImportFromXml, this keeps the product name untrimmed and leaves the position
        ''' unchanged. The account currency comes from the first position only and is never reset.
        ''' </summary>
        Public Sub AddPosition(ByVal pos As IBTPosition)
            m_positionsById(pos.OrderNumber) = pos
            m_accountPositions.Add(pos)
            m_productPositions.Add(pos)
            If TypeOf pos Is IBTOpenPosition Then m_openPositions.Add(DirectCast(pos, IBTOpenPosition))
            modBridgeTraderHelper.AddToCollection(m_positionsByAccount, pos.AccountNumber, pos)
            modBridgeTraderHelper.AddToCollection(m_positionsByProduct, pos.Product, pos)
            m_accountNumbers.Add(pos.AccountNumber)
            m_productNames.Add(pos.Product)
            If m_accountCurrency Is Nothing Then m_accountCurrency = pos.BaseCurrency
        End Sub
    End Class

    Private Class PositionValuation
        Public OptionQuote As IOptionQuote
        Public Position As IBTOpenPosition
        Public Quantity As Long
        Public BasePrice As Double
        Public BaseVolatility As Double
        Public VolatilityShift As Double
        Public DomesticInterest As Double
        Public ForeignInterest As Double
    End Class

    Private Structure SPANScenarioValues
        Public LongQuantity As Long
        Public ShortQuantity As Long
        Public UnderlyingQuantity As Long
        Public ContractMultiplier As Double
        Public FixedMarginAmount As Double
    End Structure

    Private Class ScenarioResultTable
        Private ReadOnly m_results As New Dictionary(Of IBTPosition, Dictionary(Of Integer, Double))

        ''' <summary>
        ''' Reading a missing position or scenario gives Nothing instead of throwing. Assigning
        ''' Nothing is ignored, so an entry cannot be cleared through this property.
        ''' </summary>
        Default Public Property Item(ByVal position As IBTPosition, ByVal scenario As Integer) As Double?
            Get
                Dim row As Dictionary(Of Integer, Double) = Nothing
                Dim v As Double
                If m_results.TryGetValue(position, row) AndAlso row.TryGetValue(scenario, v) Then Return v
                Return Nothing
            End Get
            Set(ByVal value As Double?)
                If Not value.HasValue Then Return
                Dim row As Dictionary(Of Integer, Double) = Nothing
                ' A position's row is created on its first write. Later writes to the same
                ' scenario overwrite the earlier value.
                If Not m_results.TryGetValue(position, row) Then
                    row = New Dictionary(Of Integer, Double)
                    m_results.Add(position, row)
                End If
                row(scenario) = value.Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' LongQuantity and ShortQuantity sum all positions by side. UnderlyingQuantity is a signed net
    ''' over spot positions only. Example: a spot buy of 5 and a spot sell of 2 give 3, 5 and 2. The
    ''' multiplier stays 1 unless a position has a positive Multiplier, and the last such position
    ''' wins.
    ''' </summary>
    Private Function GetSPANScenarioValues(ByVal positions As IEnumerable(Of IBTOpenPosition), ByVal product As String) As SPANScenarioValues
        Dim r As SPANScenarioValues
        r.ContractMultiplier = 1
        For Each p As IBTOpenPosition In positions
            If p.isSpot Then r.UnderlyingQuantity += If(p.isBuy, p.Quantity, -p.Quantity)
            If p.isBuy Then r.LongQuantity += p.Quantity Else r.ShortQuantity += p.Quantity
            If p.Multiplier > 0 Then r.ContractMultiplier = p.Multiplier
        Next
        ' The fixed margin comes from configuration for this account and product, and is 0 when
        ' none is set.
        r.FixedMarginAmount = m_btl.RemotingClient.Configuration.GetConfigurationDouble(CInt(mstrAccount), product, "fixedmarginamount", "Get fixed margin amount per product", 0)
        Return r
    End Function

    Private Function GetVolatilityScanRange(ByVal accountNumber As Integer, ByVal product As String) As Double
        ' Falls back to 25 when no scan range is configured for the account and product.
        Return m_btl.RemotingClient.Configuration.GetConfigurationDouble(accountNumber, product, "spanvolatilityscanrange", "Get SPAN volatility scan range", 25)
    End Function

    ''' <summary>
    ''' Only configValue is parsed, with 1 as the fallback; the product does not change the result.
    ''' </summary>
    Private Shared Function GetProductFactor(ByVal product As String, ByVal configValue As String) As Double
        Return modBridgeTraderHelper.ParseDouble(configValue, 1)
    End Function

    ''' <summary>Logs the reason a server notice names and queues the account's reload with it.</summary>
    Private Sub LogMessage(ByVal message As String)
        ' The same text serves as both the log entry and the reload reason, logged at Information
        ' level.
        DirectCast(m_btl, CBridgeTrader).LogState(message, ElsymLogger.LogLevel.Information)
        Reload(message)
    End Sub

    Partial Public Class XmlPositions
        ''' <summary>
        ''' Each repeated row element directly under the root maps to one list item, with no element
        ''' wrapping the list.
        ''' </summary>
        <Xml.Serialization.XmlElement("row")> Public Rows As List(Of CBTPosition)
    End Class

    Partial Public Class XmlOpenPositions
        ''' <summary>
        ''' Same row mapping as XmlPositions, but each item is read as a CBTOpenPosition.
        ''' </summary>
        <Xml.Serialization.XmlElement("row")> Public Rows As List(Of CBTOpenPosition)
    End Class

    Partial Private Class AccountBalanceInfo
        ''' <summary>
        ''' What-if snapshot: the new orders' cost moves the balance, their value the liquidity and
        ''' their margin the initial margin; the per-product margins are listed as collateral.
        ''' </summary>
        Friend Function WithTotals(ByVal cost As Double, ByVal value As Double, ByVal margin As Double, ByVal productMargins As Dictionary(Of String, Double)) As IBTAccountBalanceInfo
            ' Passes cost, value, margin and the per-product margins to WithAdjustments unchanged
            ' and in the same order.
            Return WithAdjustments(cost, value, margin, productMargins)
        End Function
    End Class
End Class
