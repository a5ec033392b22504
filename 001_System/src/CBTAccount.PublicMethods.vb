' Answers account queries from the open positions container: it looks up single positions, takes
' snapshots of grouped positions, builds option, spot and custom product summaries, lists currency
' balances and estimates balance info. Each query reads Me.OpenPositionsContainer once. When that
' is Nothing it returns Nothing or an empty collection. Otherwise it holds the container's
' SyncRoot while it walks the container's collections, so the walk cannot interleave with other
' code that locks the same object. The EstimatedBalanceInfo overloads fill in defaults and pass
' through one another until they reach CalculateBalanceInfo.
Imports BridgeTraderInterfaces

Partial Public Class CBTAccount
    Implements BridgeTraderInterfaces.IBTAccount

#Region "Public Events"
    ''' <summary>
    ''' Declared to satisfy IBTAccount.Update. None of the methods below raise it.
    ''' </summary>
    Public Event Update As BridgeTraderInterfaces.AccountUpdateHandler Implements BridgeTraderInterfaces.IBTAccount.Update
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Scans AllPositions rather than OpenPositions and tests isOpen as well, so a closed entry
    ''' with the same number is skipped and the first open match is returned. If nothing matches,
    ''' the result is Nothing.
    ''' </summary>
    Public Function OpenPositionByPositionNumber(ByVal PositionNumber As Long) As BridgeTraderInterfaces.IBTOpenPosition Implements BridgeTraderInterfaces.IBTAccount.OpenPositionByPositionNumber
        Dim objContainer As COpenPositionsContainer
        Dim objPosition As BridgeTraderInterfaces.IBTOpenPosition
        Dim objResult As BridgeTraderInterfaces.IBTOpenPosition

        objResult = Nothing

        ' Copying the property into a local means the null check and the SyncLock both use the
        ' same container instance.
        objContainer = Me.OpenPositionsContainer
        If (objContainer Is Nothing) Then
            Return Nothing
        End If

        ' Holding the container's lock keeps the enumeration from running while other code that
        ' locks SyncRoot changes the collection.
        SyncLock objContainer.SyncRoot
            For Each objPosition In objContainer.AllPositions()
                If (objPosition.PositionNumber = PositionNumber) And (objPosition.isOpen) Then
                    objResult = objPosition
                    Exit For
                End If
            Next
        End SyncLock

        OpenPositionByPositionNumber = objResult
    End Function

    ''' <summary>
    ''' Return a group of all positions.  Positions kept in containers based on
    ''' instrument type, and not consolidated under a single key
    ''' </summary>
    ''' <remarks>
    ''' This is used by the GUI to avoid synchronization issues
    ''' </remarks>
    Public Function GroupPositions() As System.Collections.ArrayList Implements BridgeTraderInterfaces.IBTAccount.GroupPositions
        Dim objContainer As COpenPositionsContainer
        Dim colResult As ArrayList

        objContainer = Me.OpenPositionsContainer
        If (objContainer Is Nothing) Then
            Return Nothing
        End If

        ' The copy is made inside the lock, so the GUI gets its own list that later container adds
        ' and removes cannot change. The position objects themselves are still the shared
        ' instances.
        SyncLock objContainer.SyncRoot
            colResult = New ArrayList(objContainer.OpenPositions())
        End SyncLock

        GroupPositions = colResult
    End Function


    ''' <summary>
    ''' Unlike GroupOpenPosition, this adds an account number filter and scans AllPositions with its
    ''' own isOpen test.
    ''' </summary>
    Public Function OpenPositionByGroupOrderNumber(ByVal GroupOrderNumber As Long, ByVal AccountNumber As String) As BridgeTraderInterfaces.IBTOpenPosition Implements BridgeTraderInterfaces.IBTAccount.OpenPositionByGroupOrderNumber
        Dim objContainer As COpenPositionsContainer
        Dim objPosition As BridgeTraderInterfaces.IBTOpenPosition
        Dim objResult As BridgeTraderInterfaces.IBTOpenPosition = Nothing

        objContainer = Me.OpenPositionsContainer
        If (objContainer Is Nothing) Then
            Return Nothing
        End If

        SyncLock objContainer.SyncRoot
            For Each objPosition In objContainer.AllPositions()
                ' This searches AllPositions with an isOpen check, so only a still-open position
                ' matching both the group order number and the account number can be returned. The first
                ' match wins.
                If objPosition.GroupOrderNumber = GroupOrderNumber And objPosition.AccountNumber = AccountNumber And objPosition.isOpen Then
                    objResult = objPosition
                    Exit For
                End If
            Next
        End SyncLock

        OpenPositionByGroupOrderNumber = objResult
    End Function

    ''' <summary>
    ''' Produces instrument → list of product summaries. For each instrument,
    ''' AllPositionsByGroupedProduct gives product key → positions. Each group becomes a
    ''' CBTAccountProductSummary filtered by txnType, putOrCall and book. A summary is kept only
    ''' when its TotalQuantity is above zero. Example: two product groups whose filtered totals are
    ''' 5 and 0 leave one summary under that instrument. An instrument where no summary qualifies
    ''' never gets a key at all.
    ''' </summary>
    Public Function CustomSummaries(ByVal txnType As BridgeTraderTxnTypes, ByVal putOrCall As Nullable(Of BridgeTraderOptionType), ByVal book As Nullable(Of BridgeTraderBookType)) As Dictionary(Of String, List(Of IBTAccountProductSummary)) Implements IBTAccount.CustomSummaries
        Dim objContainer As COpenPositionsContainer
        Dim strInstrument As String
        Dim dict As New Dictionary(Of String, List(Of IBTAccountProductSummary))

        objContainer = Me.OpenPositionsContainer
        ' With no container, callers get an empty dictionary rather than Nothing, so they can
        ' iterate the result without a null check.
        If (objContainer Is Nothing) Then Return dict ' no pos, no summaries

        SyncLock objContainer.SyncRoot
            For Each strInstrument In objContainer.Instruments()
                Dim instSummaries As Dictionary(Of String, List(Of BridgeTraderInterfaces.IBTPosition))
                Dim kvp As KeyValuePair(Of String, List(Of BridgeTraderInterfaces.IBTPosition))
                Dim positions As List(Of BridgeTraderInterfaces.IBTPosition)
                Dim acctSummary As IBTAccountProductSummary

                instSummaries = Nothing
                ' Any exception from the grouping call is treated the same as having no groups.
                ' That instrument is skipped and the loop moves on to the next one.
                Try
                    instSummaries = Me.AllPositionsByGroupedProduct(strInstrument)
                Catch ex As Exception
                    instSummaries = Nothing
                End Try
                ' Nothing and empty results are both skipped before any summary objects are built.
                If (instSummaries Is Nothing) Then Continue For
                If (instSummaries.Count <= 0) Then Continue For

                For Each kvp In instSummaries
                    positions = kvp.Value
                    acctSummary = New CBTAccountProductSummary(positions, kvp.Key, strInstrument, txnType, putOrCall, book)
                    If (acctSummary.TotalQuantity > 0) Then
                        modBridgeTraderHelper.AddToCollection(Of String, IBTAccountProductSummary)(dict, strInstrument, acctSummary)
                    End If
                Next
            Next
        End SyncLock

        Return dict
    End Function

    ''' <summary>
    ''' Joins the OptionSummary results for every option instrument into one flat list, in the order
    ''' OptionInstruments yields them. With no container, or no option positions, the list is empty.
    ''' </summary>
    Public Function OptionSummaries() As System.Collections.Generic.List(Of BridgeTraderInterfaces.IBTAccountProductSummary) Implements BridgeTraderInterfaces.IBTAccount.OptionSummaries
        Dim objContainer As COpenPositionsContainer
        Dim colSummaries As New List(Of BridgeTraderInterfaces.IBTAccountProductSummary)
        Dim strInstrument As String
        Dim pc As IEnumerator(Of String)
        Dim colSubSummaries As List(Of BridgeTraderInterfaces.IBTAccountProductSummary)

        objContainer = Me.OpenPositionsContainer
        If (objContainer Is Nothing) Then
            Return colSummaries ' no pos, no summaries
        End If

        SyncLock objContainer.SyncRoot
            pc = Nothing
            Try
                ' This manual enumerator loop, with its Finally block, behaves like For Each. The
                ' enumerator is disposed even if OptionSummary throws, and the lock is still
                ' released when the SyncLock exits.
                pc = objContainer.OptionInstruments().GetEnumerator()
                Do While pc.MoveNext
                    strInstrument = pc.Current
                    colSubSummaries = Me.OptionSummary(strInstrument)
                    ' Empty per-instrument lists are skipped, so only instruments with summaries
                    ' add entries.
                    If (colSubSummaries.Count > 0) Then
                        colSummaries.AddRange(colSubSummaries)
                    End If
                Loop
            Finally
                If (pc IsNot Nothing) Then
                    pc.Dispose()
                End If
            End Try
        End SyncLock

        OptionSummaries = colSummaries
    End Function


    ''' <summary>
    ''' The same flow as OptionSummaries, but it walks SpotInstruments and calls SpotSummary, so
    ''' spot and option summaries stay in separate lists.
    ''' </summary>
    Public Function SpotSummaries() As System.Collections.Generic.List(Of BridgeTraderInterfaces.IBTAccountProductSummary) Implements BridgeTraderInterfaces.IBTAccount.SpotSummaries
        Dim objContainer As COpenPositionsContainer
        Dim colSummaries As New List(Of BridgeTraderInterfaces.IBTAccountProductSummary)
        Dim strInstrument As String
        Dim pc As IEnumerator(Of String)
        Dim colSubSummaries As List(Of BridgeTraderInterfaces.IBTAccountProductSummary)

        objContainer = Me.OpenPositionsContainer
        If (objContainer Is Nothing) Then
            Return colSummaries ' no pos, no summaries
        End If

        SyncLock objContainer.SyncRoot
            pc = Nothing
            Try
                pc = objContainer.SpotInstruments().GetEnumerator()
                Do While pc.MoveNext
                    strInstrument = pc.Current
                    colSubSummaries = Me.SpotSummary(strInstrument)
                    If (colSubSummaries.Count > 0) Then
                        colSummaries.AddRange(colSubSummaries)
                    End If
                Loop
            Finally
                If (pc IsNot Nothing) Then
                    pc.Dispose()
                End If
            End Try
        End SyncLock

        SpotSummaries = colSummaries
    End Function


    ''' <summary>
    ''' Builds one entry per currency, taken from CurrencyBalance and in the order Currencies yields
    ''' them. With no container, the ArrayList is empty.
    ''' </summary>
    Public Function Balances() As System.Collections.ArrayList Implements BridgeTraderInterfaces.IBTAccount.Balances
        Dim objContainer As COpenPositionsContainer
        Dim strCurrency As String
        Dim pc As IEnumerator(Of String)

        Dim colBalances As New ArrayList

        objContainer = Me.OpenPositionsContainer
        If (objContainer Is Nothing) Then
            Return colBalances
        End If

        SyncLock objContainer.SyncRoot
            pc = Nothing
            Try
                pc = objContainer.Currencies().GetEnumerator()
                Do While pc.MoveNext
                    strCurrency = pc.Current
                    ' The balance is read while the lock is held, so the set of currencies and
                    ' their balances come from the same state of the container.
                    colBalances.Add(objContainer.CurrencyBalance(strCurrency))
                Loop
            Finally
                If (pc IsNot Nothing) Then pc.Dispose()
            End Try
        End SyncLock

        ' Both the function-name assignment and the explicit Return hand back the same list. The
        ' Return is the one that takes effect.
        Balances = colBalances
        Return colBalances
    End Function
    ''' <summary>
    ''' Searches only OpenPositions and matches on group order number alone, with no account filter
    ''' and no isOpen test. The first match is returned, or Nothing if there is none.
    ''' </summary>
    Public Function GroupOpenPosition(ByVal GroupOrderNumber As Long) As BridgeTraderInterfaces.IBTOpenPosition Implements BridgeTraderInterfaces.IBTAccount.GroupOpenPosition
        Dim objContainer As COpenPositionsContainer
        Dim objPosition As BridgeTraderInterfaces.IBTOpenPosition
        Dim objResult As BridgeTraderInterfaces.IBTOpenPosition

        objResult = Nothing

        objContainer = Me.OpenPositionsContainer
        If (objContainer Is Nothing) Then
            Return Nothing
        End If

        SyncLock objContainer.SyncRoot
            For Each objPosition In objContainer.OpenPositions()
                If (objPosition.GroupOrderNumber = GroupOrderNumber) Then
                    objResult = objPosition
                    Exit For
                End If
            Next
        End SyncLock

        GroupOpenPosition = objResult
    End Function


    ''' <summary>
    ''' Shortest public form. It sets IsolateToNewOrders to False and falls through to the
    ''' three-argument overload.
    ''' </summary>
    Public Overloads Function EstimatedBalanceInfo(ByVal AccountNumber As String, ByVal NewOrders As System.Collections.ArrayList) As BridgeTraderInterfaces.IBTAccountBalanceInfo Implements BridgeTraderInterfaces.IBTAccount.EstimatedBalanceInfo
        Return Me.EstimatedBalanceInfo(AccountNumber, NewOrders, False)
    End Function

    Public Overloads Function EstimatedBalanceInfo(ByVal AccountNumber As String, ByVal NewOrders As System.Collections.ArrayList, ByVal IsolateToNewOrders As Boolean) As BridgeTraderInterfaces.IBTAccountBalanceInfo Implements BridgeTraderInterfaces.IBTAccount.EstimatedBalanceInfo
        ' Passes an empty isolation currency and Nothing for the spot price override into the
        ' five-argument public overload.
        Return Me.EstimatedBalanceInfo(AccountNumber, NewOrders, IsolateToNewOrders, "", Nothing)
    End Function


    Public Overloads Function EstimatedBalanceInfo(ByVal AccountNumber As String, ByVal NewOrders As System.Collections.ArrayList, ByVal IsolateToNewOrders As Boolean, ByVal OverrideSpotPrice As Object) As BridgeTraderInterfaces.IBTAccountBalanceInfo Implements BridgeTraderInterfaces.IBTAccount.EstimatedBalanceInfo
        ' Keeps the caller's override spot price but still passes an empty isolation currency.
        Return Me.EstimatedBalanceInfo(AccountNumber, NewOrders, IsolateToNewOrders, "", OverrideSpotPrice)
    End Function

    ''' <summary>
    ''' Session-taking form. It applies the same defaults as the public three-argument chain: False,
    ''' "" and Nothing.
    ''' </summary>
    Protected Overloads Function EstimatedBalanceInfo(ByVal SessionID As String, ByVal AccountNumber As String, ByVal NewOrders As System.Collections.ArrayList) As BridgeTraderInterfaces.IBTAccountBalanceInfo
        Return Me.EstimatedBalanceInfo(SessionID, AccountNumber, NewOrders, False, "", Nothing)
    End Function

    ''' <summary>
    ''' Every overload ends here. SessionID is accepted but not passed on. CalculateBalanceInfo gets
    ''' m_btl.BaseCurrency plus the caller's account, orders, isolation flag, isolation currency and
    ''' override price. Example chain: EstimatedBalanceInfo(acct, orders) → (acct, orders, False) →
    ''' (acct, orders, False, "", Nothing) → ("", acct, orders, False, "", Nothing) →
    ''' CalculateBalanceInfo.
    ''' </summary>
    Protected Overloads Function EstimatedBalanceInfo(ByVal SessionID As String, ByVal AccountNumber As String, ByVal NewOrders As System.Collections.ArrayList, ByVal IsolateToNewOrders As Boolean, ByVal IsolateToExistingOrdersCurrency As String, ByVal OverrideSpotPrice As Object) As BridgeTraderInterfaces.IBTAccountBalanceInfo
        Return CalculateBalanceInfo(m_btl.BaseCurrency, AccountNumber, NewOrders, IsolateToNewOrders, IsolateToExistingOrdersCurrency, OverrideSpotPrice)
    End Function

    ''' <summary>
    ''' Estimates the balance information of the account with the given new orders added.
    ''' </summary>
    ''' <param name="AccountNumber"></param>
    ''' <param name="NewOrders"></param>
    ''' <param name="IsolateToNewOrders"></param>
    ''' <param name="IsolateToExistingOrdersCurrency"></param>
    ''' <param name="OverrideSpotPrice"></param>
    ''' <returns></returns>
    ''' <remarks>When sessionID is supported, we will change this to be session specific for the sessionid key in BTAccountInfo</remarks>
    Public Overloads Function EstimatedBalanceInfo(ByVal AccountNumber As String, ByVal NewOrders As System.Collections.ArrayList, ByVal IsolateToNewOrders As Boolean, ByVal IsolateToExistingOrdersCurrency As String, ByVal OverrideSpotPrice As Object) As BridgeTraderInterfaces.IBTAccountBalanceInfo
        ' Supplies an empty SessionID and goes through the Protected six-argument overload, so the
        ' result does not depend on any session.
        Return Me.EstimatedBalanceInfo("", AccountNumber, NewOrders, IsolateToNewOrders, IsolateToExistingOrdersCurrency, OverrideSpotPrice)
    End Function

#End Region

End Class
