' An account object reads open and closed positions for an account number, in one of two modes. A
' root account, built from the bridge trader, owns an open-positions container, calls Reload on
' first container access and subscribes to the remoting client's deal, server, margin and
' open-position events. An admin account, built from a root account, owns no data and reads its
' parent's containers, narrowing the open positions to its own account number. Every read of a
' container happens under that container's LockObject, and collection properties return new
' HashSet copies so callers can iterate them without holding the lock.
Imports Newtonsoft.Json
Imports FxBPricesInterfaces
Imports FxBPrices
Imports BridgeTraderInterfaces
Imports BridgeTraderInterfaces.BridgeTraderConstants
Imports BridgeTraderInterfaces.SharedContructs


Imports System.Collections.Concurrent
Imports SynchronizerNS

Partial Public Class CBTAccount
    Implements IBTAccount
#Region "Properties"
    Private mstrAccount As String
    ''' <summary>
    ''' Set by InitAccount. The BTL property exposes it so an admin account can take the same
    ''' instance from its parent.
    ''' </summary>
    Protected m_btl As IBridgeTrader
    ''' <summary>
    ''' While False, the first OpenPositionsContainer access on a root account calls Reload. The
    ''' admin constructor sets it to True up front.
    ''' </summary>
    Protected m_blnReloadedOnce As Boolean = False
    Private myScheduler As SynchronizerNS.FxBThreadPoolScheduler
    Private mdicPersons As Dictionary(Of String, IBridgeTraderPerson) = New Dictionary(Of String, IBridgeTraderPerson)

    Private mobjOpenPositionsContainer As COpenPositionsContainer
    ''' <summary>
    ''' Starts at a fixed early date until some other code sets it. MaxAccountLastUpdated reads it
    ''' under the open-positions container lock.
    ''' </summary>
    Private mdtmMaxAccountLastUpdated As Date = New Date(2000, 1, 1, 0, 0, 0)
    ''' <summary>
    ''' Closed positions keyed by deal ID. Admin accounts never touch their own copy and go through
    ''' ClosedPositionsHash to the parent's dictionary.
    ''' </summary>
    Private mdicClosedPositionsHash As Dictionary(Of String, ClosedPositionsContainer) = New Dictionary(Of String, ClosedPositionsContainer)
    Private mdblBridgeCommission As Double = 0
    ''' <summary>
    ''' Nothing on a root account. When set, the container and closed-position properties read
    ''' through the parent instead of local fields.
    ''' </summary>
    Private WithEvents m_parentAcct As CBTAccount = Nothing
    Private Const NegativeBalanceMaxValue As Integer = 30
    Private mblnIsFullReloadNeeded As Boolean = False

#Region "Supporting class strcutures"

#End Region
#End Region
#Region "Constructors"
    ''' <summary>
    ''' InitAccount must run first: the AddHandler lines dereference m_btl and would fail if it were
    ''' still Nothing.
    ''' </summary>
    Public Sub New(ByVal AccountNumber As String, ByRef BTL As IBridgeTrader)
        MyBase.New()
        InitAccount(AccountNumber, BTL)
        mobjOpenPositionsContainer = New COpenPositionsContainer(BTL)
        Me.myScheduler = New FxBThreadPoolScheduler("BTL", "Internal Account Collection", New MidebexLogger.StatFactory)
        AddHandler m_btl.RemotingClient.DealCreated, AddressOf DealFlowUpdate
        AddHandler m_btl.RemotingClient.ServerEvent, AddressOf OnServerEvent
        AddHandler m_btl.RemotingClient.PersonMarginUpdate, AddressOf OnMarginUpdate
        AddHandler m_btl.RemotingClient.OpenPositionsUpdated, AddressOf OnOpenPositionsUpdate
    End Sub

    ''' <summary>
    ''' Creates no container and attaches no handlers. DirectCast throws if BridgeAcct is not a
    ''' CBTAccount. m_parentAcct is assigned before InitAccount because InitAccount reads the
    ''' parent's BTL.
    ''' </summary>
    Public Sub New(ByVal AccountNumber As String, ByRef BridgeAcct As IBTAccount)
        'Admin Constructor
        m_parentAcct = DirectCast(BridgeAcct, CBTAccount)
        m_blnReloadedOnce = True
        InitAccount(AccountNumber, m_parentAcct.BTL)
    End Sub

    Protected Overridable Sub OnServerEvent(ByVal eventType As BridgeTraderServerEvents)
        If eventType = BridgeTraderServerEvents.Reconnected Then
            LogMessage(modBridgeTraderHelper.str(5715))
        End If
    End Sub

    Protected Overridable Sub OnMarginUpdate(ByVal personNumber As Integer)
        ' Converts the person number to a string so it can be matched against the container's
        ' account keys.
        If IsOwnAccount(CStr(personNumber)) Then
            LogMessage(String.Format(modBridgeTraderHelper.str(5658), personNumber))
        End If
    End Sub

    Protected Overridable Sub OnOpenPositionsUpdate(ByVal updatedAccounts As IEnumerable(Of String), ByVal reason As String)
        ' A Nothing or empty list is ignored.
        If updatedAccounts Is Nothing OrElse Not updatedAccounts.Any Then Exit Sub
        'check that this account is flagged to update
        For Each acct As String In updatedAccounts
            If IsOwnAccount(acct) Then
                ' Falls back to a fixed message when reason is Nothing. Exit Sub keeps it to one
                ' log line per event, even if several listed accounts match.
                LogMessage(If(reason, modBridgeTraderHelper.str(5706)))
                Exit Sub
            End If
        Next
    End Sub
#End Region
#Region "CBTAccount Constructor for External Accounts"
    Private Sub InitAccount(ByVal AccountNumber As String, ByRef BTL As IBridgeTrader)
        mstrAccount = AccountNumber
        m_btl = BTL
    End Sub
#End Region
#Region "Hashtable Indexer"
    Friend ReadOnly Property BTL() As IBridgeTrader
        Get
            Return m_btl
        End Get
    End Property

    ''' <summary>
    ''' Root: may call Reload, then returns the account's own container. Admin: under the parent
    ''' container's lock, returns ForAccount for this account number, or Nothing if the parent has
    ''' no container.
    ''' </summary>
    Private ReadOnly Property OpenPositionsContainer() As COpenPositionsContainer
        Get
            If m_parentAcct Is Nothing Then
                If Not m_blnReloadedOnce Then Reload()

                Return mobjOpenPositionsContainer
            Else
                Dim parentData As COpenPositionsContainer = m_parentAcct.OpenPositionsContainer
                If parentData Is Nothing Then
                    Return Nothing
                End If
                SyncLock parentData.LockObject
                    Return parentData.ForAccount(mstrAccount)
                End SyncLock
            End If
        End Get
    End Property
    Public ReadOnly Property Accounts() As HashSet(Of String)
        Get
            Dim data = OpenPositionsContainer
            If data Is Nothing Then
                Return Nothing
            Else
                SyncLock data.LockObject
                    ' Copies the account list inside the lock so the returned set stays usable
                    ' after the lock is released.
                    Return New HashSet(Of String)(data.GetAllAccounts())
                End SyncLock
            End If
        End Get
    End Property
    Public ReadOnly Property MaxAccountLastUpdated() As Date
        Get
            ' Only admin accounts have no container of their own. For them the date is returned
            ' without any lock.
            If mobjOpenPositionsContainer Is Nothing Then Return mdtmMaxAccountLastUpdated
            SyncLock mobjOpenPositionsContainer.LockObject
                Return mdtmMaxAccountLastUpdated
            End SyncLock
        End Get
    End Property
#End Region
#Region "Helper functions"
    'this accounts number containers
    Protected ReadOnly Property DemoAccounts As HashSet(Of String)
        Get
            Dim data = OpenPositionsContainer
            If data Is Nothing Then
                Return Nothing
            Else
                SyncLock data.LockObject
                    Return New HashSet(Of String)(data.GetDemoAccounts())
                End SyncLock
            End If
        End Get
    End Property
    Protected ReadOnly Property ProdAccounts As HashSet(Of String)
        Get
            Dim data = OpenPositionsContainer
            If data Is Nothing Then
                Return Nothing
            Else
                SyncLock data.LockObject
                    Return New HashSet(Of String)(data.GetProdAccounts())
                End SyncLock
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns False when no container is available, for example an admin account whose parent has
    ''' none.
    ''' </summary>
    Friend Function IsOwnAccount(ByVal accountNumber As String) As Boolean
        Dim data = OpenPositionsContainer
        If data Is Nothing Then
            Return False
        End If
        SyncLock data.LockObject
            Return data.ContainsAccount(accountNumber)
        End SyncLock
    End Function

    Private ReadOnly Property IBTAccount_AccountNumber() As String Implements IBTAccount.AccountNumber
        Get
            Return mstrAccount
        End Get
    End Property
#End Region
#Region "Re-Structured Code"
    ''' <summary>
    ''' Admin accounts return the parent's dictionary, so every account built on the same parent
    ''' shares one closed-positions store.
    ''' </summary>
    Private ReadOnly Property ClosedPositionsHash() As Dictionary(Of String, ClosedPositionsContainer)
        Get
            If m_parentAcct Is Nothing Then
                Return mdicClosedPositionsHash
            Else
                Return m_parentAcct.ClosedPositionsHash
            End If
        End Get
    End Property
    Private ReadOnly Property ClosedPositions_Positions(ByVal dealID As String) As List(Of IBTPosition)
        Get
            Dim positionsHash As Dictionary(Of String, ClosedPositionsContainer) = ClosedPositionsHash
            Dim dealContainer As ClosedPositionsContainer = Nothing
            ' The dictionary's SyncRoot is held only for the lookup. The deal container is then
            ' locked on its own below.
            SyncLock CType(positionsHash, ICollection).SyncRoot
                positionsHash.TryGetValue(dealID, dealContainer)
            End SyncLock
            If dealContainer IsNot Nothing Then
                SyncLock dealContainer.Positions.LockObject
                    Dim positionsLists As IEnumerable(Of IBTPosition) = Nothing
                    'Exists in Active
                    If Me.m_parentAcct Is Nothing Then
                        positionsLists = dealContainer.Positions.GetAllPositions()
                    Else
                        positionsLists = dealContainer.Positions.GetPositions(Accounts)
                    End If
                    If positionsLists IsNot Nothing Then
                        Return positionsLists.ToList
                    End If
                    ' Nothing is returned when the deal is unknown or the container yields no
                    ' list.
                    Return Nothing
                End SyncLock
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Deserializes a deal-flow XML payload and checks whether any row belongs to this account.
    ''' Blank input is skipped, and any exception raised while deserializing or scanning is caught
    ''' and discarded.
    ''' </summary>
    Protected Overridable Sub DealFlowUpdate(ByVal xmlData As String)
        If Not modBridgeTraderHelper.IsNullOrWhiteSpace(xmlData) Then
            Try
                Dim objData As XmlPositions = CType(DeserializeXmlSerializer(xmlData, GetType(XmlPositions)), XmlPositions)

                Dim blnFound As Boolean = False
                If objData.Rows.Count > 0 Then
                    Dim positionsContainer = OpenPositionsContainer
                    If positionsContainer IsNot Nothing Then
                        SyncLock positionsContainer.LockObject
                            ' Scans every row even after a match. The container lock is held for
                            ' the whole loop.
                            For Each Position As IBTPosition In objData.Rows
                                If positionsContainer.ContainsAccount(Position.AccountNumber) Then
                                    blnFound = True
                                Else
                                    'some other account data
                                End If
                            Next
                            'end of sync
                        End SyncLock
                        ' Logs only after at least one reload has run and at least one row
                        ' matched. And evaluates both operands, which has no side effect here.
                        If m_blnReloadedOnce And blnFound Then
                            LogMessage(str(5405))
                        End If
                    End If
                End If
                Exit Sub
            Catch ex As Exception
            End Try
        End If
    End Sub

    Protected Function AllPositions() As List(Of IBTPosition)
        ' Passes Nothing as the account filter, while AllPositionsByAccount passes a one-element
        ' array holding the given account number.
        Return AllPositionsForAccounts(Nothing)
    End Function

    Protected Function AllPositionsByAccount(ByVal AccountNumber As String) As List(Of IBTPosition)
        Return AllPositionsForAccounts(New String() {AccountNumber})
    End Function
#End Region
End Class
