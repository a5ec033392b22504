' Keeps per-account pricing state for one account: the constructor builds the price store and the
' settings collection around this instance and, for a live instance, wires remote calendar and
' bridge events to cache-clearing and refresh handlers. LoadIncrements and LoadOptionContractData
' fill the shared AccountCache object from the remote spreads and per-symbol configuration,
' falling back to defaults when the account does not validate or a read throws. A configuration
' event clears the account cache and the price cache before raising CachesReset to listeners.
Imports FxBPricesInterfaces
Imports ElsymLogger
Imports System.Runtime.Serialization.Formatters.Binary
Imports ICSharpCode.SharpZipLib.Checksums
Imports ICSharpCode.SharpZipLib.Zip.Compression
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams

Namespace FxBPrices
Partial Public Class CCompanyPrices
    Implements ICompanyPrices, IDisposable
    Private _prices As IPrices
    Private _remote As IFxBPricesRemote2
    Private _exportOptionValues As ExportOptionValues
    Private _xmlFormat As FxBXMLFormat
    Private _settingsModels As ICompanySettingsCollection
    Private _guid As Guid
    Private _accountNumber As String = Nothing
    ''' <summary>
    ''' Child price objects keyed by string; starts empty.
    ''' </summary>
    Private _accountPrices As New Dictionary(Of String, ICompanyPrices)
    Private _sharedCache As CacheState
    ''' <summary>
    ''' Created by the field initializer before the constructor body runs, so the constructor's
    ''' _accountCache assignment points at this same instance and both names see the same data.
    ''' </summary>
    Private m_cahceconfig As New AccountCache
    Friend _fixedTime As Nullable(Of DateTime) = Nothing
    Private _isLive As Boolean
    ''' <summary>
    ''' Set to the UTC creation time; public, so callers can update it.
    ''' </summary>
    Public LastUsed As DateTime = DateTime.UtcNow
    Public UseSharedOptionPriceCache As Boolean = False
    Private _isDisposed As Boolean = False

    ''' <summary>
    ''' Only a live instance subscribes to remote events; a non-live one never reacts to calendar
    ''' reloads, configuration, spread or LP configuration events. A Nothing sharedCache is replaced
    ''' with a fresh CacheState, so _sharedCache is never Nothing afterwards.
    ''' </summary>
    Private Sub New(ByRef remote As IFxBPricesRemote2, ByVal accountNumber As String, ByRef sharedCache As CacheState, ByVal snapshot As FxOptionCache.PriceSnapshot, ByVal isLive As Boolean)
        _accountNumber = accountNumber
        _accountCache = m_cahceconfig
        ' CPrices receives this instance as its owner together with the starting snapshot.
        Me._prices = New CPrices(CType(Me, ICompanyPrices), snapshot)
        _remote = remote
        Me._settingsModels = New CCompanySettingsCollection(CType(Me, ICompanyPrices))
        _exportOptionValues = ExportOptionValues.None
        Me._sharedCache = sharedCache
        If Me._sharedCache Is Nothing Then Me._sharedCache = New CacheState()
        Me._isLive = isLive
        If isLive Then
            ' Each subscription checks its own chain of members for Nothing, so a partly built
            ' remote still lets the constructor finish.
            If (Me._remote IsNot Nothing) AndAlso (Me._remote.Calendar IsNot Nothing) Then AddHandler CType(Me._remote.Calendar, CFXCalendar).FXDays.DaysReloaded, AddressOf Me.ClearFeedCache
            If (Me._remote IsNot Nothing) AndAlso (Me._remote.BridgeTraderLink IsNot Nothing) AndAlso (Me._remote.BridgeTraderLink.RemotingClient IsNot Nothing) Then
                AddHandler Me._remote.BridgeTraderLink.RemotingClient.ConfigurationEvent, AddressOf Me.RaiseCachesReset
                AddHandler Me._remote.BridgeTraderLink.RemotingClient.SpreadsEvent, AddressOf Me.RefreshPrices
                AddHandler Me._remote.BridgeTraderLink.RemotingClient.LPConfigurationEvent, AddressOf Me.NotifyCallbacks
            End If
        End If
    End Sub


    Friend Sub OnPricesUpdated(ByVal key As String)
    End Sub

    Private Sub LoadIncrements()
        Dim account As String = Nothing, symbol As ISymbol = Nothing
        ' When the account does not validate, all four increments are reset to zero rather than
        ' keeping older values.
        If Me.ValidateAccount(account, symbol, False) Then
            Dim symbolName As String = symbol.SymbolLongName, spreads As BridgeTraderInterfaces.ISpreads = Me._remote.BridgeTraderLink.RemotingClient.Spreads
            ' Option bid and ask increments go into Bid and Ask, and spot bid and ask increments
            ' into Last and Open.
            Me.m_cahceconfig.Bid = spreads.OptionBidIncrement(account, symbolName)
            Me.m_cahceconfig.Ask = spreads.OptionAskIncrement(account, symbolName)
            Me.m_cahceconfig.Last = spreads.SpotBidIncrement(account, symbolName)
            Me.m_cahceconfig.Open = spreads.SpotAskIncrement(account, symbolName)
        Else
            Me.m_cahceconfig.Bid = 0.0
            Me.m_cahceconfig.Ask = 0.0
            Me.m_cahceconfig.Last = 0.0
            Me.m_cahceconfig.Open = 0.0
        End If
    End Sub

    ''' <summary>
    ''' Delegates to the account cache and passes this instance to it.
    ''' </summary>
    Friend ReadOnly Property CachedConfigs() As CachedConfigSet
        Get
            Return Me.m_cahceconfig.GetOrCreateRateCache(Me)
        End Get
    End Property

    Private Sub LoadOptionContractData()
        Dim account As String = Nothing, symbol As ISymbol = Nothing
        If Me.ValidateAccount(account, symbol, False) Then
            Dim enabled As Integer = 1
            ' If the read throws, enabled stays 1, so IsStale ends up True.
            Try
                enabled = Me.GetConfigurationInt3(account, symbol, "EnableTrading", "GetParamBoolValue", 1)
            Catch ex As Exception
            End Try
            Me.m_cahceconfig.IsStale = (enabled <> 0)
            Try
                ' A failed read sets each of these three fields to 0 rather than leaving the
                ' earlier value.
                Me.m_cahceconfig.ContractStyle = CType(Me.GetConfigurationInt3(account, symbol, "OptionType", "GetParamIntValue", 0), OptionContractStyle)
            Catch ex As Exception
                Me.m_cahceconfig.ContractStyle = 0
            End Try
            Try
                Me.m_cahceconfig.Version = Me.GetConfigurationInt3(account, symbol, "LimitOrderTypeAllowed", "GetParamIntValue", 0)
            Catch ex As Exception
                Me.m_cahceconfig.Version = 0
            End Try
            Try
                Me.m_cahceconfig.FeedType = CType(Me.GetConfigurationInt3(account, symbol, "AggregationFeedType", "GetParamIntValue", 0), AggregateFeedType)
            Catch ex As Exception
                Me.m_cahceconfig.FeedType = 0
            End Try
            Try
                ' Each entry is "id|value": "12|1.5" stores 12 -> 1.5, while "7" or "7|abc" stores
                ' 7 -> 1. Entries whose id does not parse as an integer are skipped, and a
                ' repeated id keeps the last value. Any exception leaves an empty dictionary.
                Me.m_cahceconfig.PricesById = New Dictionary(Of Integer, Double)
                Dim entries As ArrayList = Me.GetConfigurationList(account, symbol, "AustralianGrid", "GetMR", "")
                If entries IsNot Nothing Then
                    For Each entry As String In entries
                        Dim parts As String() = Split(entry, "|")
                        Dim id As Integer, value As Double
                        If Int32.TryParse(parts(0), id) Then
                            value = 1
                            If parts.Length > 1 Then
                                If Not Double.TryParse(parts(1), System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, value) Then value = 1
                            End If
                            Me.m_cahceconfig.PricesById(id) = value
                        End If
                    Next
                End If
            Catch ex As Exception
                Me.m_cahceconfig.PricesById = New Dictionary(Of Integer, Double)
            End Try
            Try
                ' IsLoaded is True only when the stored value is exactly 1, and False on any other
                ' value or on an exception.
                If Me.GetConfigurationInt3(account, symbol, "GridEnabled", "GetParam", 0) = 1 Then
                    Me.m_cahceconfig.IsLoaded = True
                Else
                    Me.m_cahceconfig.IsLoaded = False
                End If
            Catch ex As Exception
                Me.m_cahceconfig.IsLoaded = False
            End Try
            Try
                ' If this read or the parse throws, PendingIds keeps its previous value; the same
                ' applies to ExpiredIds below.
                Dim list As ArrayList = Me.GetConfigurationList(account, symbol, "TradingDays", "List", "")
                Me.m_cahceconfig.PendingIds = Me.ParseFeedIds(list)
            Catch
            End Try
            Try
                Dim list As ArrayList = Me.GetConfigurationList(account, symbol, "HolidayDates", "List", "")
                Me.m_cahceconfig.ExpiredIds = Me.ParseFeedIds(list)
            Catch
            End Try

            Dim retiredList As ArrayList = Nothing
            Try
                retiredList = Me.GetConfigurationList(account, symbol, "MarketPrices", "GetM_AH", "")
            Catch ex As Exception
            End Try
            ' ParseFeedIds2 runs even when the read failed and retiredList is still Nothing.
            Me.m_cahceconfig.RetiredIds = Me.ParseFeedIds2(retiredList)
            ' Double.MaxValue is the fallback that GetConfigurationDouble receives for both High
            ' and Low.
            Me.m_cahceconfig.High = Me.GetConfigurationDouble(account, symbol, "LotSize", "GetParamDoubleValue", Double.MaxValue, #9/9/9999#)
            Me.m_cahceconfig.Low = Me.GetConfigurationDouble(account, symbol, "MaximumVolume", "GetParamDoubleValue", Double.MaxValue, #9/9/9999#)
        Else
            ' An account that does not validate gets American contracts and is marked stale.
            Me.m_cahceconfig.ContractStyle = OptionContractStyle.American
            Me.m_cahceconfig.IsStale = True
        End If
        ' These checks run on both branches, so PendingIds and ExpiredIds are never Nothing after
        ' this method returns.
        If Me.m_cahceconfig.PendingIds Is Nothing Then Me.m_cahceconfig.PendingIds = New List(Of Integer)
        If Me.m_cahceconfig.ExpiredIds Is Nothing Then Me.m_cahceconfig.ExpiredIds = New List(Of Integer)
    End Sub

    Private Sub RaiseCachesReset()
        ' Both caches are cleared before the event is raised, so handlers that reload data never
        ' read stale cached values.
        Me.m_cahceconfig.ResetAll()
        CType(Me._prices, CPrices).ClearCache()
        RaiseEvent CachesReset()
    End Sub

    Friend Event CachesReset As CacheRefreshHandler
End Class
End Namespace
