' Reloads an account's open positions in the background, answers position and balance queries, and
' handles disposal for CBTAccount. Any Reload call gives a Nothing reason the default "margin". A
' child account forwards the call up to the account with no parent, which queues the work on
' myScheduler. The work item fetches the open-positions XML, imports it, raises the update events
' with the outcome, and records a timing tagged with the account type. Position and balance
' queries read OpenPositionsContainer under its SyncRoot lock and return Nothing when there is no
' container. Dispose detaches the remoting client handlers and disposes the scheduler once.
Imports BridgeTraderInterfaces
Imports SynchronizerNS
Imports ElsymLogger

Partial Public Class CBTAccount
    Implements IBTAccount


    ''' <summary>
    ''' Set by the first Dispose(Boolean) call so that later calls skip the cleanup.
    ''' </summary>
    Private m_blnAlreadyDisposed As Boolean

    Public Event AccountUpdate As AccountUpdateHandler Implements IBTAccount.AccountUpdate

    Protected Function AllPositionsForAccounts(ByVal AccountNumberFilter As IEnumerable(Of String)) As List(Of IBTPosition)
        Return AllPositions(AccountNumberFilter, PositionFilterType.Account)
    End Function

    ''' <summary>
    ''' Wraps the single product in a one-element array so that it shares the multi-product filter
    ''' path.
    ''' </summary>
    Private Function AllPositionsForProduct(ByVal s As String) As List(Of IBTPosition)
        Return AllPositionsForProducts(New String() {s})
    End Function

    Protected Function AllPositionsForProducts(ByVal Products As IEnumerable(Of String)) As List(Of IBTPosition)
        Return AllPositions(Products, PositionFilterType.Product)
    End Function

    Private Function AllPositionsByGroupedAccount(ByVal s As String) As Dictionary(Of String, List(Of IBTPosition))
        Return ConvertPositionsToGroupedPositions(AllPositionsByAccount(s))
    End Function

    Private Function AllPositionsByGroupedProduct(ByVal s As String) As Dictionary(Of String, List(Of IBTPosition))
        Return ConvertPositionsToGroupedPositions(AllPositionsForProduct(s))
    End Function

    ''' <summary>
    ''' Buckets positions by BaseCurrency through AddToCollection. A Nothing list yields an empty
    ''' dictionary rather than Nothing.
    ''' </summary>
    Private Function ConvertPositionsToGroupedPositions(ByVal s As List(Of IBTPosition)) As Dictionary(Of String, List(Of IBTPosition))
        Dim dict As New Dictionary(Of String, List(Of IBTPosition))
        If s IsNot Nothing Then
            For Each pos In s
                AddToCollection(dict, pos.BaseCurrency, pos)
            Next
        End If
        Return dict
    End Function

    ''' <summary>
    ''' Shared query for the account and product filters. The result is copied into a new list with
    ''' ToList before the SyncRoot lock is released, so callers enumerate the copy without holding
    ''' the lock. Returns Nothing when the container is absent or returns Nothing itself.
    ''' </summary>
    Private Function AllPositions(ByVal s As IEnumerable(Of String), ByVal filterType As PositionFilterType) As List(Of IBTPosition)
        Dim dict = OpenPositionsContainer
        If dict IsNot Nothing Then
            SyncLock dict.SyncRoot
                Dim IBTPositions As IEnumerable(Of IBTPosition)
                If filterType = PositionFilterType.Account Then
                    IBTPositions = dict.GetAllPositionsByAccount(s)
                Else
                    IBTPositions = dict.GetAllPositionsByProduct(s)
                End If
                If IBTPositions Is Nothing Then Return Nothing
                Return IBTPositions.ToList
            End SyncLock
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Takes the same container lock as the position queries and returns Nothing when there is no
    ''' container.
    ''' </summary>
    Private Function BalanceInfo(ByVal AccountNumber As String) As IBTAccountBalanceInfo Implements IBTAccount.BalanceInfo
        Dim dict = OpenPositionsContainer
        If dict IsNot Nothing Then
            SyncLock dict.SyncRoot
                Return dict.GetBalanceInfo(AccountNumber)
            End SyncLock
        Else
            Return Nothing
        End If
    End Function

    Private Function DefaultCommission(ByVal commType As BridgeTraderCommissionType) As Double Implements IBTAccount.DefaultCommission
        Dim Increment = mstrAccount
        ' The whole person cache is locked, so within this method the lookup, the fetch from m_btl
        ' and the insert for the mstrAccount key happen as one step.
        SyncLock DirectCast(mdicPersons, ICollection).SyncRoot
            Dim dealer As IBridgeTraderPerson = Nothing
            ' On a cache miss the person is fetched and stored under the account code. An unknown
            ' code throws instead of caching Nothing.
            If Not mdicPersons.TryGetValue(Increment, dealer) Then
                dealer = m_btl.GetPerson(Increment)
                If dealer Is Nothing Then Throw New Exception("could not find trader with code " & Increment)
                mdicPersons(Increment) = dealer
            End If
            Return dealer.DefaultCommission(commType)
        End SyncLock
    End Function

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        ' Finalization is suppressed because the cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_blnAlreadyDisposed Then
            ' Handlers and the scheduler are released only on the Dispose() path, since they are
            ' managed objects.
            If disposing Then
                RemoveHandler m_btl.RemotingClient.DealCreated, AddressOf DealFlowUpdate
                RemoveHandler m_btl.RemotingClient.ServerEvent, AddressOf OnServerEvent
                RemoveHandler m_btl.RemotingClient.PersonMarginUpdate, AddressOf OnMarginUpdate
                RemoveHandler m_btl.RemotingClient.OpenPositionsUpdated, AddressOf OnOpenPositionsUpdate
                If myScheduler IsNot Nothing Then
                    myScheduler.Dispose()
                End If
            End If
            m_blnAlreadyDisposed = True
        End If

    End Sub

    ''' <summary>
    ''' Asynchronously reloads the account and, upon completion, raises the <see>AccountUpdate</see> event.
    ''' </summary>
    Private Sub Reload() Implements IBTAccount.Reload
        Reload(True)
    End Sub

    Private Sub Reload(ByVal reloadAllAccounts As Boolean)
        Reload(reloadAllAccounts, Nothing)
    End Sub

    Private Sub Reload(ByVal reloadReason As String)
        Reload(True, reloadReason)
    End Sub

    ''' <summary>
    ''' Child accounts forward to their parent, so only the root account queues the reload. The
    ''' reason, defaulted to "margin", ends up in the update event args.
    ''' </summary>
    Protected Sub Reload(ByVal reloadAllAccounts As Boolean, ByVal reloadReason As String)
        If reloadReason Is Nothing Then reloadReason = "margin"
        If m_parentAcct Is Nothing Then
            QueueReloadWorkItem(reloadAllAccounts, reloadReason)
        Else
            Call m_parentAcct.Reload(reloadAllAccounts, reloadReason)
        End If

    End Sub

    Private Sub QueueReloadWorkItem(ByVal reloadAllAccounts As Boolean, ByVal reloadReason As String)
        ' Both flags travel to the worker packed in BackgroundUpdateArgType, and ReloadAccount
        ' unpacks them.
        myScheduler.QueueUserWorkItem(AddressOf ReloadAccount, New BackgroundUpdateArgType(reloadAllAccounts, reloadReason), True)
    End Sub


    Private Sub ReloadAccount(ByVal s As Object)
        Dim updateArgs = DirectCast(s, BackgroundUpdateArgType)
        ' Does nothing on child accounts, because Reload routes their requests to the parent.
        If m_parentAcct Is Nothing Then
            Dim start = DateTime.UtcNow
            Dim ex As Exception = Nothing
            Dim UpdatedAccounts As New HashSet(Of String)
            Dim bmks As New Benchmarker
            ' A failure while fetching or importing is caught and passed to subscribers in
            ' args.Exception instead of being thrown on the worker thread. If ImportXml throws,
            ' UpdatedAccounts stays the empty set.
            Try
                bmks.Mark("Getting Open Positions xml")
                Dim opXml As String = GetOpenPositions()
                bmks.Mark("Importing Open Positions xml")
                UpdatedAccounts = ImportXml(opXml, updateArgs.reloadAllAccounts, bmks)
            Catch ex1 As Exception
                ex = ex1
            End Try
            ' Marked as reloaded even when the fetch or import failed.
            m_blnReloadedOnce = True
            Dim args As accountUpdateEventArgs
            args.Account = Me
            args.UpdatedAccounts = UpdatedAccounts
            args.ReloadReason = updateArgs.reloadReason

            args.Exception = ex
            args.Benchmarker = bmks
            ' Exceptions from event handlers are recorded under "BTMargin" so that the timing step
            ' still runs.
            Try
                OnUpdate(args)
            Catch ex1 As Exception
                DirectCast(m_btl, CBridgeTrader).RecordException("BTMargin", ex1.Message, False)
            End Try

            Try
                Dim params As Integer = 0
                Dim paramType As String = ""
                ' If mstrAccount is not numeric, params stays 0 and the account lookup uses key 0.
                Integer.TryParse(mstrAccount, params)
                If DirectCast(m_btl.RemotingClient, BTRemotingClient).GetAccounts().ContainsKey(params) Then
                    With DirectCast(DirectCast(m_btl.RemotingClient, BTRemotingClient).GetAccounts()(params), accountInfoStruct)
                        Select Case .PersonType
                            Case accountType.Firm
                                paramType = "firm"
                            Case accountType.LimitOrderOnly
                                paramType = "limit order only"
                            Case accountType.NoTrading
                                paramType = "no trading"
                            Case accountType.Normal
                                paramType = "client account"
                            Case accountType.Report
                                paramType = "report"
                            Case Else
                                paramType = "unknown account type " & .PersonType
                        End Select
                        ' Example: a Normal account with PersonLevel 2 gives "client account with
                        ' level 2". If the account key is not found, paramType stays empty.
                        paramType = paramType & " with level " & .PersonLevel
                    End With
                End If

                ' The recorded span runs from before the XML fetch until now, so it includes
                ' import and event handler time.
                DirectCast(m_btl, CBridgeTrader).RecordTiming("", "BTMargin", "update margin", paramType, start, DateTime.UtcNow)
            Catch ex1 As Exception
                DirectCast(m_btl, CBridgeTrader).RecordException("BTMargin", ex1.Message, False)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Raises AccountUpdate and then UpdateEvent's handlers, both with the same args.
    ''' </summary>
    Protected Overridable Sub OnUpdate(ByVal args As accountUpdateEventArgs)
        ProcessDelegate(AccountUpdateEvent, args)
        ProcessDelegate(UpdateEvent, args)
    End Sub

    Public Function ImportXml(ByVal opXml As String, ByVal reloadAllAccounts As Boolean, ByVal bm As Benchmarker) As HashSet(Of String)
        ' Nothing is rejected before any benchmark mark. Whitespace-only input is rejected inside
        ' the Try, so the "deserialization complete" mark is still recorded.
        If opXml Is Nothing Then Throw New ArgumentException("Null may not be passed as open positions XML string")
        If bm IsNot Nothing Then bm.Mark("deserializing object")
        Dim op As XmlOpenPositions
        Try
            If opXml.Trim.Length = 0 Then Throw New ArgumentException("Empty string may not be passed as open positions XML string")
            op = DirectCast(DeserializeXmlSerializer(opXml, GetType(XmlOpenPositions)), XmlOpenPositions)
        Finally
            If bm IsNot Nothing Then bm.Mark("deserialization complete")
        End Try
        ' The set returned here is what ReloadAccount places in the event's UpdatedAccounts.
        Return ImportXml(op, reloadAllAccounts, bm)
    End Function

End Class
