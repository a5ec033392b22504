' Keeps the in-memory indexes of imported open positions for a bridge trader account consistent:
' by order number, account, product, group order number and account/product margin, plus
' per-product instrument counters and per-account balance data. ImportFromXml adds one position to
' every index and folds grouped positions into a shared group position. RemoveAccounts takes an
' account's entries back out of the same indexes. GetBalanceInfo builds a per-account summary from
' those indexes and caches it until Clear or RemoveAccounts drops the entry.
Imports BridgeTraderInterfaces
Imports ElsymLogger
Imports System.Xml.Serialization
Imports Synchronizer

Partial Public Class CBTAccount
    Implements IBTAccount

#Region "Metodi di comodo"

    Partial Private Class COpenPositionsContainer
#Region "Reset"
        ''' <summary>
        ''' Empties every index, including the cached balance summaries, so the next GetBalanceInfo
        ''' call rebuilds them from whatever is imported afterwards.
        ''' </summary>
        Public Sub Clear()
            m_positionsByOrderNumber.Clear()
            m_importedPositions.Clear()
            m_positionsByAccount.Clear()
            m_positionsByProduct.Clear()
            m_spotInstrumentCounts.Clear()
            m_groupPositionsByGroupOrderNumber.Clear()
            m_instrumentCounts.Clear()
            m_productMargins.Clear()
            m_allPositions.Clear()

            m_optionInstrumentCounts.Clear()
            m_balanceTotalsByAccount.Clear()
            m_balanceInfoByAccount.Clear()
            m_demoAccountNumbers.Clear()
            m_accountNumbers.Clear()
            m_groupPositions.Clear()
        End Sub
#End Region

#Region "Decrement"
        ''' <summary>
        ''' Rimuove le posizioni dell'account indicato
        ''' </summary>
        Public Sub RemoveAccounts(ByVal accountNumbers As IEnumerable(Of String), Optional ByVal benchmark As Benchmarker = Nothing)

            ' A Nothing list is a no-op; an empty list leaves the account-keyed maps untouched but
            ' still walks every position and group position.
            If accountNumbers Is Nothing Then Exit Sub

            ' Account-keyed entries are dropped first; removing a key that is not present does
            ' nothing here, so accounts with no positions are accepted.
            For Each accountNumber In accountNumbers
                m_accountNumbers.Remove(accountNumber)
                m_balanceInfoByAccount.Remove(accountNumber)
                m_balanceTotalsByAccount.Remove(accountNumber)
                m_demoAccountNumbers.Remove(accountNumber)

                m_positionsByAccount.Remove(accountNumber)
            Next

            ' Matching positions are collected and taken out of m_allPositions in a second loop,
            ' because removing items from a collection while For Each enumerates it would throw.
            Dim OandPOpen As New List(Of IBTPosition)
            Dim newGroupPosition As New HashSet(Of CBTAccount.CAccountProductKey)
            For Each opos In m_allPositions
                If benchmark IsNot Nothing Then benchmark.Mark("decrement getposition")
                Dim accnum As String = opos.AccountNumber
                ' Contains on an IEnumerable is a linear scan, so the cost grows with positions
                ' times accounts removed.
                If Not accountNumbers.Contains(accnum) Then Continue For
                Try

                    OandPOpen.Add(opos)

                    '2019/11/19 - per le group position opt GPT la gestione è differente
                    If opos.OrderNumber <> 0 Then

                        m_positionsByOrderNumber.Remove(opos.OrderNumber)
                        m_importedPositions.Remove(opos)

                        Dim productname As String = opos.Product.Trim
                        ' The account/product pairs seen here select which per-product margin
                        ' entries are dropped after the loop.
                        newGroupPosition.Add(New CBTAccount.CAccountProductKey(accnum, productname))
                        Dim listGroupPositionOPT As List(Of IBTPosition) = Nothing
                        If m_positionsByProduct.TryGetValue(productname, listGroupPositionOPT) Then
                            listGroupPositionOPT.Remove(opos)
                            ' An emptied product list is removed so m_positionsByProduct holds no
                            ' keys without positions.
                            If listGroupPositionOPT.Count = 0 Then
                                'rimozione anche dell'elemento
                                m_positionsByProduct.Remove(productname)
                            End If
                        End If

                        ' Mirrors the increments in ImportFromXml: the general counter always,
                        ' plus the spot or option counter by position kind.
                        modBridgeTraderHelper.Decrement(m_instrumentCounts, productname)
                        If opos.isSpot Then
                            modBridgeTraderHelper.Decrement(m_spotInstrumentCounts, productname)
                        ElseIf opos.isOption Then
                            modBridgeTraderHelper.Decrement(m_optionInstrumentCounts, productname)
                        End If
                    End If

                Finally
                    If benchmark IsNot Nothing Then benchmark.Mark("decrement iterate position")
                End Try
            Next

            For Each opos In OandPOpen
                If benchmark IsNot Nothing Then benchmark.Mark("decrement remove getposition")
                Try
                    m_allPositions.Remove(opos)
                Finally
                    If benchmark IsNot Nothing Then benchmark.Mark("decrement remove position")
                End Try
            Next

            ' Each margin entry was stored once per account and product on import, so one Remove
            ' per collected key clears it.
            For Each key In newGroupPosition
                m_productMargins.Remove(key)
            Next

            'creazione variazione posizioni
            Dim newGPList As New List(Of IBTOpenPosition)
            ' Group positions are matched by account in the same collect-then-remove pattern, and
            ' the group order number index is cleared in the same pass.
            For Each groupPos In m_groupPositions
                If accountNumbers.Contains(groupPos.AccountNumber) Then
                    newGPList.Add(groupPos)
                    m_groupPositionsByGroupOrderNumber.Remove(groupPos.GroupOrderNumber)
                End If
            Next

            For Each groupPos In newGPList
                m_groupPositions.Remove(groupPos)
            Next
        End Sub

        ''' <summary>
        ''' Rimuove le posizioni dell'account indicato
        ''' </summary>
        Public Sub RemoveAccount(ByVal accountNumber As String, Optional ByVal benchmark As Benchmarker = Nothing)
            ' Wraps the single account in an array so both entry points share one removal path.
            RemoveAccounts(New String() {accountNumber}, benchmark)
        End Sub

#End Region

#Region "Increment"
        Public Sub ImportFromXml(ByRef position As IBTPosition)

            ' Only CBTPosition instances are accepted; any other IBTPosition implementation makes
            ' DirectCast throw.
            Dim p As CBTPosition = DirectCast(position, CBTPosition)

            '19/11/2011 - upgrade Cumulo GPT
            p.BTL = m_bridgeTrader

            ' The first imported position sets the container currency; a later position with a
            ' different base currency sets it to an empty string. Example: EUR then EUR keeps EUR,
            ' EUR then USD gives an empty string.
            If Me.m_currency Is Nothing Then
                Me.m_currency = position.BaseCurrency
            ElseIf Me.m_currency <> position.BaseCurrency Then
                Me.m_currency = ""
            End If

            Dim productname As String = position.Product.Trim

            m_importedPositions.Add(position)
            ' A repeated order number overwrites the earlier entry in this index, while
            ' m_importedPositions and m_allPositions keep both.
            m_positionsByOrderNumber(position.OrderNumber) = position

            ' Positions sharing a group order number are summed into one group position. Example:
            ' two positions in group 7 with quantities 3 and 5 give a group position of quantity
            ' 8.
            If position.GroupOrderNumber > 0 Then
                Dim GroupPosition As IBTOpenPosition = Nothing
                If Me.m_groupPositionsByGroupOrderNumber.TryGetValue(position.GroupOrderNumber, GroupPosition) Then
                    '19/11/2011 - upgrade Cumulo GPT
                    GroupPosition.Quantity += position.Quantity
                    GroupPosition.StopQuantityAvailable += position.StopQuantityAvailable
                    GroupPosition.LimitQuantityAvailable += position.LimitQuantityAvailable

                Else
                    ' The group position is a copy made by an XML serialize/deserialize round
                    ' trip, so later additions to its quantities leave the first member position
                    ' unchanged.
                    GroupPosition = DirectCast(modBridgeTraderHelper.DeserializeXmlSerializer(modBridgeTraderHelper.SerializeXmlSerializer(position, GetType(CBTOpenPosition), Nothing), GetType(CBTOpenPosition)), IBTOpenPosition)
                    DirectCast(GroupPosition, CBTOpenPosition).BTL = m_bridgeTrader
                    ' The copy takes the group order number as its own order number, which matches
                    ' the key it is stored under.
                    GroupPosition.OrderNumber = position.GroupOrderNumber

                    m_groupPositionsByGroupOrderNumber(position.GroupOrderNumber) = GroupPosition
                    m_groupPositions.Add(GroupPosition)
                End If
            End If

            'Strutture sottostanti per alimentare il calcolo delle posizioni contabili

            'GPT - Default
            modBridgeTraderHelper.Increment(m_instrumentCounts, productname)
            If position.isSpot Then
                modBridgeTraderHelper.Increment(m_spotInstrumentCounts, productname)
                ' A spot position loses its expiry here and then takes the alternate expiry string
                ' if one was imported.
                p.expireDateStr = String.Empty
            ElseIf position.isOption Then
                modBridgeTraderHelper.Increment(m_optionInstrumentCounts, productname)
            End If

            If String.IsNullOrEmpty(p.expireDateStr) Then
                p.expireDateStr = p.alt_expireDateStr
            End If
            ' Read before non-zero order numbers clear it, for the per-product margin entry below.
            Dim productMargin As Double = modBridgeTraderHelper.ParseDouble(p.product_margin, 0)
            If position.OrderNumber <> 0 Then
                p.product_margin = String.Empty
            End If
            p.alt_expireDateStr = String.Empty

            'GPT - Optiopns
            'Ma l'opzione può avere più posizioni aperte su uno stesso account, quindi non concatenate.
            modBridgeTraderHelper.AddToCollection(m_positionsByProduct, productname, position)

            Dim alk As New CBTAccount.CAccountProductKey(position.AccountNumber, productname)

            ' Balance totals are built only from the first position seen for each account; later
            ' positions of the same account do not change them.
            If Not Me.m_balanceTotalsByAccount.ContainsKey(position.AccountNumber) Then
                Me.m_balanceTotalsByAccount.Add(position.AccountNumber, New CBTAccount.BalanceTotals(p))
                If p.isDemo Then
                    m_demoAccountNumbers.Add(position.AccountNumber)
                End If
            End If
            ' These fields are cleared only after BalanceTotals has been given p, so its
            ' constructor receives them as imported.
            p.multiplierStr = String.Empty
            p.isDemoInt = 0
            p.TotalInitialMargin = Nothing
            p.CreditLine = Nothing
            p.EndBalance = Nothing

            m_accountNumbers.Add(position.AccountNumber)

            'Strutture di comodo per notifiche cumulo specifico per prodotto
            If Not Me.m_productMargins.ContainsKey(alk) Then Me.m_productMargins.Add(alk, productMargin)

            modBridgeTraderHelper.AddByAccount(m_positionsByAccount, position)

            m_allPositions.Add(position)

        End Sub
#End Region

        ''' <summary>
        ''' Ritorna informazioni sintetiche per riepiloghi
        ''' </summary>
        Public Function GetBalanceInfo(ByVal accountNumber As String) As IBTAccountBalanceInfo
            Dim balanceInfo As IBTAccountBalanceInfo = Nothing
            Dim r As IEnumerable(Of IBTPosition) = Nothing
            ' A cached summary is returned as is; positions imported later for the same account
            ' are not reflected until Clear or RemoveAccounts removes the entry.
            If m_balanceInfoByAccount.TryGetValue(accountNumber, balanceInfo) Then
                Return balanceInfo
            End If
            r = Me.GetPositions(accountNumber)
            ' An account with no positions gets a fresh summary that is not cached, so it is
            ' rebuilt on every call.
            If r Is Nothing OrElse Not r.Any() Then
                balanceInfo = New CBTAccount.AccountBalanceInfo(Me.m_bridgeTrader, accountNumber)
                Return balanceInfo
            End If

            Dim t As CBTAccount.BalanceTotals = Me.GetBalanceTotals(accountNumber)


            balanceInfo = New CBTAccount.AccountBalanceInfo(Me.m_bridgeTrader, r, t)

            m_balanceInfoByAccount(accountNumber) = balanceInfo

            Return balanceInfo
        End Function

        ''' <summary>
        ''' Ritorna le posizioni dell'account indicato
        ''' </summary>
        Public Function ForAccount(ByVal accountNumber As String) As COpenPositionsContainer
            ' Both overloads pass a position sequence to the ForAccount overload that takes one;
            ' this one narrows it to the account.
            Return Me.ForAccount(Me.GetPositions(accountNumber))
        End Function

        ''' <summary>
        ''' Ritorna le posizioni di tutti gli account
        ''' </summary>
        Public Function ForAccount() As COpenPositionsContainer
            ' The no-argument form passes every imported position.
            Return Me.ForAccount(Me.m_importedPositions)
        End Function

    End Class

#End Region

End Class
