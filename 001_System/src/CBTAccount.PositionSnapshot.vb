' Nested helper types of CBTAccount. PositionSnapshot's query members read indexes the snapshot
' keeps of positions by id, account, product, group and summary, and they resolve lookups by one
' key or by a set of keys with fallbacks. ReportRequest pairs a request time and coverages with a
' new snapshot. OperationResult carries a success flag with a message. OptionValueCache stores
' per-position, per-index option values that expire 30 seconds after they are set.
' MarginScenarioDataRowCollection holds scenario metadata and hands out rows only for the margin
' style it was built with.
Imports BridgeTraderInterfaces

Partial Public Class CBTAccount
    Implements IBTAccount

    Partial Private Class PositionSnapshot

        ''' <summary>
        ''' Builds a snapshot on the same bridge trader and feeds each position through AddPosition,
        ''' so the subset's indexes are rebuilt by the normal add path. A Nothing sequence yields an
        ''' empty snapshot.
        ''' </summary>
        Private Function CreateSubset(ByVal positions As IEnumerable(Of IBTPosition)) As PositionSnapshot
            Dim subset As New PositionSnapshot(m_bridgeTrader)
            If positions IsNot Nothing Then
                For Each pos In positions
                    subset.AddPosition(pos)
                Next
            End If
            Return subset
        End Function

        ''' <summary>
        ''' An account currency that is Nothing or empty falls back to the bridge trader's
        ''' BaseCurrency.
        ''' </summary>
        Public ReadOnly Property CurrencyCode() As String
            Get
                ' this should be calculated only if account currency is not set
                If (String.IsNullOrEmpty(m_accountCurrency)) Then
                    Return m_bridgeTrader.BaseCurrency
                Else
                    Return m_accountCurrency
                End If
            End Get
        End Property
        ''' <summary>
        ''' These getters hand out the snapshot's own collection objects, so anything a caller adds
        ''' or removes changes the snapshot itself.
        ''' </summary>
        Public Function GetPositionsById() As Dictionary(Of Long, IBTPosition)
            Return m_positionsById
        End Function
        Public Function GetProductPositions() As List(Of IBTPosition)
            Return m_productPositions
        End Function
        Public Function GetPositionsByAccount() As Dictionary(Of String, List(Of IBTPosition))
            Return m_positionsByAccount
        End Function
        Public Function GetAccountPositions() As List(Of IBTPosition)
            Return m_accountPositions
        End Function
        Public Function GetOpenPositions() As List(Of IBTOpenPosition)
            Return m_openPositions
        End Function

        Public Function GetPositionsForAccount(ByVal key As String) As IEnumerable(Of IBTPosition)
            Return GetPositions(key, PositionGrouping.Account)
        End Function
        Public Function GetPositionsForAccounts(ByVal keys As IEnumerable(Of String)) As IEnumerable(Of IBTPosition)
            Return GetPositions(keys, PositionGrouping.Account)
        End Function

        Public Function GetPositionsForProduct(ByVal key As String) As IEnumerable(Of IBTPosition)
            Return GetPositions(key, PositionGrouping.Product)
        End Function
        Public Function GetPositionsForProducts(ByVal keys As IEnumerable(Of String)) As IEnumerable(Of IBTPosition)
            Return GetPositions(keys, PositionGrouping.Product)
        End Function

        ''' <summary>
        ''' A Nothing or empty key, a key missing from the index, or an unmatched grouping leaves
        ''' positions as Nothing. That case becomes an empty sequence, so callers can enumerate
        ''' without a null check. For example, an unknown account "X" gives Enumerable.Empty.
        ''' </summary>
        Private Function GetPositions(ByVal key As String, ByVal grouping As PositionGrouping) As IEnumerable(Of IBTPosition)
            Dim positions As List(Of IBTPosition) = Nothing
            If Not String.IsNullOrEmpty(key) Then
                Select Case grouping
                    Case PositionGrouping.Account
                        m_positionsByAccount.TryGetValue(key, positions)
                    Case PositionGrouping.Product
                        m_positionsByProduct.TryGetValue(key, positions)
                End Select
            End If
            Return If(positions, Enumerable.Empty(Of IBTPosition))
        End Function

        ''' <summary>
        ''' Keys that are Nothing or empty mean no filter and return the whole account or product
        ''' list. A single key uses the dictionary lookup. Two or more keys scan the full list.
        ''' </summary>
        Private Function GetPositions(ByVal keys As IEnumerable(Of String), ByVal grouping As PositionGrouping) As IEnumerable(Of IBTPosition)
            Dim result As IEnumerable(Of IBTPosition)

            ' When keys is Nothing the inner If yields False, so Not gives True. Nothing is
            ' therefore treated like an empty key set and never reaches keys.Count.
            If Not If(keys Is Nothing, False, keys.Any) Then
                Select Case grouping
                    Case PositionGrouping.Account
                        result = m_accountPositions
                    Case PositionGrouping.Product
                        result = m_productPositions
                    Case Else
                        result = Enumerable.Empty(Of IBTPosition)()
                End Select
            ElseIf (keys.Count = 1) Then
                result = GetPositions(keys.First, grouping)
            Else
                ' Where is deferred, so the filter runs each time the result is enumerated,
                ' against the list contents at that moment. For keys {"A","B"} with Account
                ' grouping, only positions whose AccountNumber is A or B come through.
                Select Case grouping
                    Case PositionGrouping.Account
                        result = m_accountPositions.Where(Function(ByVal pos As IBTPosition) keys.Contains(pos.AccountNumber))
                    Case PositionGrouping.Product
                        result = m_productPositions.Where(Function(ByVal pos As IBTPosition) keys.Contains(pos.Product))
                    Case Else
                        result = Enumerable.Empty(Of IBTPosition)()
                End Select
            End If
            Return result
        End Function

        ''' <summary>
        ''' Unlike GetPositions, a missing or empty key returns Nothing here rather than an empty
        ''' value, so callers must check the result.
        ''' </summary>
        Public Function GetPositionGroup(ByVal key As String) As PositionGroup
            Dim group As PositionGroup = Nothing
            If Not String.IsNullOrEmpty(key) Then
                m_positionGroups.TryGetValue(key, group)
            End If
            Return group
        End Function

        ''' <summary>
        ''' Each returns the dictionary's live Keys view. It reflects later changes to the summaries
        ''' and must not be enumerated while they are modified.
        ''' </summary>
        Public Function GetAccountSummaryKeys() As IEnumerable(Of String)
            Return m_accountSummaries.Keys
        End Function
        Public Function GetProductSummaryKeys() As IEnumerable(Of String)
            Return m_productSummaries.Keys
        End Function
        Public Function GetCurrencySummaryKeys() As IEnumerable(Of String)
            Return m_currencySummaries.Keys
        End Function
        Public Function GetPositionGroupKeys() As IEnumerable(Of String)
            Return m_positionGroups.Keys
        End Function

        Public Function HasPositionGroup(ByVal key As String) As Boolean
            Return m_positionGroups.ContainsKey(key)
        End Function

        Public Function GetAccountNumbers() As HashSet(Of String)
            Return m_accountNumbers
        End Function
        Public Function GetProductNames() As HashSet(Of String)
            Return m_productNames
        End Function
        Public Function GetExposures() As Dictionary(Of ExposureKey, Double)
            Return m_exposures
        End Function

        ''' <summary>
        ''' Returns Nothing both when the id is unknown and when the stored position does not
        ''' implement IBTOpenPosition.
        ''' </summary>
        Public Function GetOpenPosition(ByVal positionId As Long) As IBTOpenPosition
            Dim position As IBTPosition = Nothing
            m_positionsById.TryGetValue(positionId, position)
            Return TryCast(position, IBTOpenPosition)
        End Function

    End Class

    ''' <summary>
    ''' Immutable description of one report request. Each request gets its own new PositionSnapshot
    ''' bound to the given bridge trader, and the constructor never reassigns the ByRef argument.
    ''' </summary>
    Private Class ReportRequest

        Public ReadOnly Coverages As BridgeTraderReportCoverages
        Public ReadOnly RequestTime As DateTime
        Public ReadOnly Snapshot As PositionSnapshot

        Public Sub New(ByVal time As DateTime, ByVal reportCoverages As BridgeTraderReportCoverages, ByRef bridgeTrader As IBridgeTrader)
            Me.RequestTime = time
            Me.Coverages = reportCoverages
            Me.Snapshot = New PositionSnapshot(bridgeTrader)
        End Sub

    End Class

    ''' <summary>
    ''' Immutable result pair; both fields are fixed at construction.
    ''' </summary>
    Private Class OperationResult
        Public ReadOnly Success As Boolean
        Public ReadOnly Message As String
        Public Sub New(ByVal succeeded As Boolean, ByVal messageText As String)
            Me.Success = succeeded
            Me.Message = messageText
        End Sub
    End Class


    ''' <summary>
    ''' Two-level cache from position to index to CachedValue. Positions that are not options are
    ''' never stored, and reading one always returns Nothing.
    ''' </summary>
    Private Class OptionValueCache
        Private m_cache As New Dictionary(Of IBTPosition, Dictionary(Of Integer, CachedValue))

        Default Public Property Item(ByVal position As IBTPosition, ByVal index As Integer) As Double?
            Get
                Dim entry As CachedValue

                Dim entries As Dictionary(Of Integer, CachedValue)

                Dim result As Double?

                result = Nothing

                ' Returns Nothing unless the position is an option with an entry at this index
                ' that has not expired. Expired entries are left in place, not removed. A value
                ' set at 12:00:00 UTC expires at 12:00:30; a read at 12:00:30 still returns it
                ' because the test is <=, while a read at 12:00:31 gets Nothing.
                If (position.isOption) Then
                    If (m_cache.ContainsKey(position)) Then
                        entries = m_cache.Item(position)
                        If (entries.ContainsKey(index)) Then
                            entry = entries.Item(index)
                            If (DateTime.UtcNow <= entry.ExpiresAt) Then
                                result = entry.Value
                            End If
                        End If
                    End If
                End If

                Return result

            End Get
            Set(ByVal value As Double?)
                If (position.isOption) Then
                    Dim entries As Dictionary(Of Integer, CachedValue) = Nothing
                    ' The per-position dictionary is created on first write and is kept even after
                    ' all its indexes are removed.
                    If (Not m_cache.TryGetValue(position, entries)) Then
                        entries = New Dictionary(Of Integer, CachedValue)
                        m_cache.Add(position, entries)
                    End If
                    If (entries IsNot Nothing) Then
                        ' Each non-null write restarts the 30-second lifetime from the current UTC
                        ' time. The updated entry is stored back under its index after its fields
                        ' are set.
                        If (value.HasValue) Then
                            Dim entry As CachedValue
                            If (Not entries.TryGetValue(index, entry)) Then
                                entry = New CachedValue
                                entries.Add(index, entry)
                            End If
                            entry.Value = value.Value
                            entry.ExpiresAt = DateTime.UtcNow.AddSeconds(30)
                            entries(index) = entry
                        ElseIf (entries.ContainsKey(index)) Then
                            entries.Remove(index)
                        End If
                    End If
                End If

            End Set
        End Property

    End Class


    Partial Protected Class MarginScenarioDataRowCollection

        Private ReadOnly m_scenarioTotals As New Dictionary(Of Integer, Double)
        Private ReadOnly m_scenarioOffsets As New Dictionary(Of Integer, Double)

        Private ReadOnly m_rows As New List(Of MarginScenarioDataRow)
        Private ReadOnly m_calcStyle As MarginCalcStyle

        Public ReadOnly SessionID As String
        Public ReadOnly AccountNumber As Integer
        Public ReadOnly CurrencyNumber As Integer
        Public ReadOnly Product As String
        Public ReadOnly MarginIndex As Integer
        Public ReadOnly RunDate As DateTime
        Public ReadOnly CalcDate As DateTime
        Public MarginValue As Double
        Public LowestScenarioIndex As Integer = 0

        ''' <summary>
        ''' Defaults to a filter that accepts every row until another function is assigned.
        ''' </summary>
        Private m_rowFilter As Func(Of MarginScenarioDataRow, Boolean) = AddressOf AcceptAllRows

        Private Shared Function AcceptAllRows(ByVal row As MarginScenarioDataRow) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' CurrencyNumber and Product come from the symbol's ID and SymbolLongName. RunDate records
        ''' construction time in UTC. An omitted calculation date takes the default in the
        ''' signature. MarginIndex is 3 for SPAN and 0 for every other style.
        ''' </summary>
        Public Sub New(ByVal session As String, ByVal account As Integer, ByRef symbol As FxBPricesInterfaces.ISymbol, ByVal calcStyle As MarginCalcStyle, _
            Optional ByVal calculationDate As DateTime = #9/9/9999#)
            Me.SessionID = session
            Me.AccountNumber = account
            Me.CurrencyNumber = symbol.ID
            Me.Product = symbol.SymbolLongName
            Me.m_calcStyle = calcStyle
            Me.RunDate = DateTime.UtcNow
            Me.CalcDate = calculationDate
            Select Case calcStyle
                Case MarginCalcStyle.SPAN
                    Me.MarginIndex = 3
                Case Else
                    Me.MarginIndex = 0
            End Select
        End Sub

        ''' <summary>
        ''' Valid only for the NFA style. It returns a row with scenario index 0 and no order, which
        ''' is not added to m_rows here.
        ''' </summary>
        Public Function NewNFARow() As MarginScenarioDataRow
            If (Me.m_calcStyle <> MarginCalcStyle.NFA) Then
                Throw New InvalidOperationException("MarginScenarioDataRow.NewNFARow is unsupported for this margin style")
            End If
            Return New MarginScenarioDataRow(0, Nothing)
        End Function

        ''' <summary>
        ''' Valid only for the SPAN style. It passes the scenario index and order to the new row,
        ''' which the caller receives without it being stored in m_rows.
        ''' </summary>
        Public Function NewSPANRow(ByVal scenarioIndex As Integer, ByVal order As IOrder) As MarginScenarioDataRow
            If (Me.m_calcStyle <> MarginCalcStyle.SPAN) Then
                Throw New InvalidOperationException("MarginScenarioDataRow.NewSPANRow is unsupported for this margin style")
            End If
            Return New MarginScenarioDataRow(scenarioIndex, order)
        End Function

    End Class

End Class
