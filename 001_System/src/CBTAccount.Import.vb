' Loads open-position XML into the account's open-positions container and resets or prunes the
' cached persons and closed-positions dictionaries. It also downloads closed and cancelled
' position reports, caching them by coverage and date, and exposes them, the open positions and
' per-product summaries through IBTAccount. ImportXml either rebuilds everything or replaces only
' the accounts that appear in the XML. Each shared collection is changed only inside a SyncLock on
' its SyncRoot. Closed reports load lazily: ClosedCancelledPositions checks the cache and, on a
' miss, calls UpdateCLosedCancelledPositions, which forwards to the parent account when one is
' set.
Imports System.Xml.Serialization
Imports BridgeTraderInterfaces
Imports ElsymLogger

Partial Public Class CBTAccount
    Implements BridgeTraderInterfaces.IBTAccount


#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles



    ''' <summary>
    ''' Returns the distinct account numbers found in the rows, which are also the accounts purged
    ''' before a partial import. Every bm?.Mark call is skipped when bm is Nothing.
    ''' </summary>
    Protected Function ImportXml(openPositions As XmlOpenPositions, reloadAllAccounts As Boolean, ByRef bm As Benchmarker) As HashSet(Of String)
        bm?.Mark("Import Xml")
        Try
            Dim accounts = New HashSet(Of String)
            Dim maxLastUpdated As DateTime
            Dim setMaxLastUpdated As Boolean = True
            If openPositions.Rows.Count > 0 Then
                For Each row As CBTOpenPosition In openPositions.Rows
                    ' The maximum last-updated value is read from the first row only; later rows
                    ' only add their account numbers, and the HashSet drops duplicates.
                    If setMaxLastUpdated Then
                        bm?.Mark("If setMaxLastUpdated Then")
                        maxLastUpdated = row.MaxAccountLastUpdated
                        setMaxLastUpdated = False
                    End If
                    bm?.Mark("accounts.Add (row.AccountNumber)")
                    accounts.Add(row.AccountNumber)
                Next
            Else
                ' With no rows, a fixed default timestamp is used and the returned set is empty.
                maxLastUpdated = New DateTime(2000, 1, 1)
            End If
            SyncLock mobjOpenPositionsContainer.SyncRoot
                bm?.Mark("SyncLock mobjOpenPositionsContainer.SyncRoot")
                ' A full reload clears the container before importing. A partial load only drops
                ' the accounts present in this XML, so other accounts' positions survive.
                If reloadAllAccounts Then
                    mobjOpenPositionsContainer?.Clear()
                    bm?.Mark("mobjOpenPositionsContainer?.Clear()")
                    For Each row In openPositions.Rows
                        bm?.Mark("mobjOpenPositionsContainer.ImportFromXml index:" & row.AccountNumber & ";item:" & row.Product)
                        mobjOpenPositionsContainer.ImportFromXml(row)
                    Next
                    If mobjOpenPositionsContainer.Positions.Count > 0 Then
                        bm?.Mark("If mobjOpenPositionsContainer.Positions.Count > 0 Then")
                        Dim keys As Boolean = True
                        For Each coll In mobjOpenPositionsContainer.Positions.Values
                            bm?.Mark("For Each coll In mobjOpenPositionsContainer.Positions.Values")
                            For Each item As CBTPosition In coll
                                bm?.Mark("For Each item As CBTPosition In coll")
                                ' Every position imported in the full reload gets an empty
                                ' maxAccountLastUpdatedStr.
                                item.maxAccountLastUpdatedStr = String.Empty
                                If keys Then
                                    bm?.Mark("If keys Then")
                                    keys = False
                                End If
                                bm?.Mark("Next (item)")
                            Next
                            bm?.Mark("Next (coll)")
                        Next
                    End If
                    ' Only the full reload stores the timestamp in mdtmMaxAccountLastUpdated; the
                    ' partial path leaves it unchanged.
                    mdtmMaxAccountLastUpdated = maxLastUpdated
                Else
                    ' Removing the listed accounts before re-importing keeps rows from a previous
                    ' load from staying next to the new ones for the same account.
                    RemoveOpenPositionsForAccounts(accounts, bm)
                    For Each row In openPositions.Rows
                        bm?.Mark("mobjOpenPositionsContainer.ImportFromXml index:" & row.AccountNumber & ";item:" & row.Product)
                        mobjOpenPositionsContainer.ImportFromXml(row)
                    Next
                End If
                bm?.Mark("End SyncLock mobjOpenPositionsContainer.SyncRoot")
            End SyncLock
            bm?.Mark("SyncLock mdicPersons.SyncRoot ")
            ' Persons are cleared fully or only for the imported accounts, following the same rule
            ' as the positions above.
            SyncLock CType(mdicPersons, ICollection).SyncRoot
                If reloadAllAccounts Then
                    mdicPersons.Clear()
                    bm?.Mark("mdicPersons.Clear")
                Else
                    RemoveAccounts(mdicPersons, accounts)
                End If
            End SyncLock
            bm?.Mark("SyncLock mdicClosedPositionsHash")
            SyncLock CType(mdicClosedPositionsHash, ICollection).SyncRoot
                ' The closed-positions cache is emptied on every import, whatever
                ' reloadAllAccounts is. The next ClosedCancelledPositions call therefore downloads
                ' again.
                mdicClosedPositionsHash.Clear()
                bm?.Mark("SyncLock mdicClosedPositionsHash")
            End SyncLock
            Return accounts
        Finally
            bm?.Mark("End ImportXml")
        End Try
    End Function

    Protected Sub RemoveOpenPositionsForAccount(Account As String, Optional bm As Benchmarker = Nothing)
        ' Wraps the single account in an array so the locking and removal live in one place.
        RemoveOpenPositionsForAccounts({Account}, bm)
    End Sub
    Protected Sub RemoveOpenPositionsForAccounts(Accounts As IEnumerable(Of String), Optional bm As Benchmarker = Nothing)
        SyncLock mobjOpenPositionsContainer.SyncRoot
            mobjOpenPositionsContainer.RemoveAccounts(Accounts, bm)
        End SyncLock
    End Sub

    Protected Sub RemoveAccount(Account As String)
        RemoveAccounts({Account})
    End Sub

    Protected Sub RemoveAccounts(Accounts As IEnumerable(Of String))
        SyncLock CType(mdicPersons, ICollection).SyncRoot
            RemoveAccounts(mdicPersons, Accounts)
        End SyncLock
    End Sub

    ''' <summary>
    ''' A Nothing list does nothing. Dictionary.Remove ignores keys that are absent, so unknown
    ''' account numbers are harmless. Callers hold the SyncRoot lock.
    ''' </summary>
    Private Shared Sub RemoveAccounts(persons As Dictionary(Of String, IBridgeTraderPerson), accountNumbers As IEnumerable(Of String))
        If accountNumbers IsNot Nothing Then
            For Each account As String In accountNumbers
                persons.Remove(account)
            Next
        End If
    End Sub

    Private Function QueryUserID() As String
        ' For the account values "541" and "542" the query uses m_btl.UserID; any other account is
        ' passed as its own account string.
        Select Case mstrAccount
            Case "541", "542"
                Return m_btl.UserID
            Case Else
                Return mstrAccount
        End Select
    End Function

    Protected Overridable Function GetOpenPositions() As String
        ' Requests the "POSIT" report at m_btl.ServerDateTime with coverage 0. Being Overridable,
        ' a subclass can supply the text instead.
        Return TryCast(m_btl, CBridgeTrader).Download("POSIT", QueryUserID(), m_btl.ServerDateTime, 0)
    End Function


    Friend Sub UpdateCLosedCancelledPositions(RequestDate As Date, DateCoverage As BridgeTraderReportCoverages)
        Dim responseText As String
        ' A child account keeps no closed-position cache of its own and refreshes the parent's
        ' cache instead.
        If m_parentAcct Is Nothing Then
            responseText = GetClosedPositions(RequestDate, DateCoverage)
            Dim xmlReports As XmlPositions
            ' An empty or whitespace-only response returns before the cache is touched, so a
            ' cached entry for this key stays as it was.
            If responseText IsNot Nothing AndAlso responseText.Trim.Length > 0 Then
                xmlReports = DeserializeXmlSerializer(responseText, GetType(XmlPositions))
            Else
                Return
            End If
            Dim dt = ClosedPositionsKey(RequestDate, DateCoverage)
            Dim container As ClosedPositionsContainer = Nothing
            SyncLock CType(mdicClosedPositionsHash, ICollection).SyncRoot
                ' An existing container for this key is reused and emptied rather than replaced.
                ' Code holding it sees the new rows.
                If Not mdicClosedPositionsHash.TryGetValue(dt, container) Then
                    container = New ClosedPositionsContainer(RequestDate, DateCoverage, m_btl)
                End If
                container.Positions.Clear()
                For Each item In xmlReports.Rows
                    container.Positions.ImportFromXml(item)
                Next
                ' The container is stored under the key again so a newly created one is added to
                ' the cache.
                mdicClosedPositionsHash(dt) = container
            End SyncLock
        Else
            m_parentAcct.UpdateCLosedCancelledPositions(RequestDate, DateCoverage)
        End If
    End Sub

    Protected Overridable Function GetClosedPositions(RequestDate As Date, DateCoverage As BridgeTraderReportCoverages) As String
        Return TryCast(m_btl, CBridgeTrader).Download("POSSTMT", QueryUserID(), RequestDate, DateCoverage)
    End Function

    Private Function ClosedPositionsKey(RequestDate As Date, DateCoverage As BridgeTraderReportCoverages) As String
        ' The key joins the coverage's text, an underscore and the date as eight digits in
        ' yyyyMMdd order. It ignores the time, so two requests on the same day with the same
        ' coverage share one entry.
        Return ReportCoverages_To_String(DateCoverage) & "_" & Format(RequestDate, "yyyyMMdd")
    End Function

    Private Function ClosedCancelledPositions(RequestDate As Date, DateCoverage As BridgeTraderReportCoverages) As ArrayList Implements IBTAccount.ClosedCancelledPositions
        Dim dt = ClosedPositionsKey(RequestDate, DateCoverage)
        Dim list As List(Of IBTPosition) = ClosedPositions_Positions(dt)
        Dim exMsg As Exception
        Try
            ' A cache miss triggers one download. If the response was empty, the second lookup
            ' still returns Nothing.
            If list Is Nothing Then
                UpdateCLosedCancelledPositions(RequestDate, DateCoverage)
                list = ClosedPositions_Positions(dt)
            End If
        Catch ex As Exception
            ' Any failure is rethrown wrapped with the request date, keeping the original as
            ' InnerException.
            exMsg = New Exception("Failed to refresh closec/cancelled positons, for " & RequestDate.ToShortDateString, ex)
            Throw exMsg
        End Try
        ' ArrayList.Adapter wraps the list without copying it. A miss yields an empty list rather
        ' than Nothing.
        Return ArrayList.Adapter(If(list, New List(Of IBTPosition)))
    End Function

    Private Function OptionSummary(Product As String) As List(Of IBTAccountProductSummary) Implements IBTAccount.OptionSummary
        Return GetSummary(AllPositionsByGroupedProduct(Product), Product, BridgeTraderTxnTypes.Option)
    End Function
    Private Function OptionSummary(AccountNumber As String, Product As String) As List(Of IBTAccountProductSummary) Implements IBTAccount.OptionSummary
        Return GetSummary(AllPositionsByGroupedAccount(AccountNumber), Product, BridgeTraderTxnTypes.Option)
    End Function
    Private Function SpotSummary(Product As String) As List(Of IBTAccountProductSummary) Implements IBTAccount.SpotSummary
        Return GetSummary(AllPositionsByGroupedProduct(Product), Product, BridgeTraderTxnTypes.Spot)
    End Function
    Private Function SpotSummary(AccountNumber As String, Product As String) As List(Of IBTAccountProductSummary) Implements IBTAccount.SpotSummary
        Return GetSummary(AllPositionsByGroupedAccount(AccountNumber), Product, BridgeTraderTxnTypes.Spot)
    End Function

    Private Function GetSummary(acctPositions As Dictionary(Of String, List(Of IBTPosition)), Product As String, TxnType As BridgeTraderTxnTypes) As List(Of IBTAccountProductSummary)
        Return BuildSummary(Product, TxnType, acctPositions)
    End Function

    Private Function BuildSummary(Product As String, TxnType As BridgeTraderTxnTypes, acctPositions As Dictionary(Of String, List(Of IBTPosition))) As List(Of IBTAccountProductSummary)
        Dim summaries As New List(Of IBTAccountProductSummary)
        ' One summary is built per dictionary entry, with the key as its account or group. A
        ' Nothing or empty dictionary gives an empty list.
        If acctPositions IsNot Nothing AndAlso acctPositions.Count > 0 Then
            For Each entry In acctPositions
                Dim positions As List(Of IBTPosition) = entry.Value
                summaries.Add(New CBTAccountProductSummary(positions, entry.Key, Product, TxnType))
            Next
        End If
        Return summaries
    End Function

    Private Function OpenPosition(OrderNumber As Long) As IBTOpenPosition Implements IBTAccount.OpenPosition
        Dim coll As COpenPositionsContainer = OpenPositionsContainer
        If coll IsNot Nothing Then
            ' The lookup runs under the container's lock. If OpenPositionsContainer is Nothing,
            ' the result is Nothing.
            SyncLock coll.SyncRoot
                Return coll.OpenPosition(OrderNumber)
            End SyncLock
        End If
        Return Nothing
    End Function

    Private Function OpenPositions() As ArrayList Implements IBTAccount.OpenPositions
        Dim coll As COpenPositionsContainer = OpenPositionsContainer
        If coll IsNot Nothing Then
            SyncLock coll.SyncRoot
                ' The positions are copied into a new ArrayList while the lock is held, so callers
                ' can enumerate the copy after the lock is released.
                Return New ArrayList(coll.AllPositions())
            End SyncLock
        End If
        Return Nothing
    End Function
End Class
