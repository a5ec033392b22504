' Keeps per-account caches of price-settings snapshots and feed-id lists, and hands out one prices
' object per account number. Model0Cache, BestSettingsFeedsList and MapFeedsToRows lock the
' account cache, while SettingsFeeds and ClearFeedCache lock the cache shared across accounts.
' ParseFeedIds2 expands composite feed ids into concrete ids, and MapFeedsToRows filters an id
' list against the liquidity-provider table and memoizes the result under the joined ids.
' CloneForAccount builds a clone the first time an account is seen and returns the same instance
' afterwards.
Imports FxBPricesInterfaces
Imports System.Collections.Generic
Imports System.Collections
Imports BridgeTraderInterfaces
Imports ElsymLogger

Namespace FxBPrices
Partial Public Class CCompanyPrices
    Implements ICompanyPrices, IDisposable

    ''' <summary>
    ''' Account-level state: quotes by key, filtered feed lists by joined id string, and retired
    ''' ids. Every read or write here happens under its SyncRoot.
    ''' </summary>
    Private _accountCache As AccountCache

    ''' <summary>
    ''' Returns the cached entry only if its FetchedAt equals settings model 0's latest entry date
    ''' and, for text keys, its ExpiresAt equals the current calendar day. Otherwise it rebuilds a
    ''' snapshot and replaces the entry. Any exception yields Nothing, so callers must handle a
    ''' missing entry.
    ''' </summary>
    Default Friend ReadOnly Property Model0Cache(ByVal pkOP As COptionQuote.DateOrTextKey, ByVal pDay As Date) As PriceEntry
        Get
            Dim pNewSvr As DateTime
            Dim pFXDay As DateTime
            Dim pPSettings As IPricesSettings
            SyncLock _accountCache.SyncRoot
                Try
                    Dim pNewPriceData As PriceEntry = Nothing
                    _accountCache.QuotesByKey.TryGetValue(pkOP, pNewPriceData)
                    If pNewPriceData IsNot Nothing Then
                        ' A hit is stamped even when the checks below reject it and it is
                        ' replaced.
                        pNewPriceData.UpdatedAt = DateTime.UtcNow
                    End If
                    pNewSvr = CType(SettingsModels(0), CCompanySettings).GetLatestEntryDate()
                    ' For date keys pFXDay is left at the default DateTime, and that value is what
                    ' gets stored in ExpiresAt.
                    If pkOP.TextValue IsNot Nothing Then
                        Dim pSymbol As ISymbol = Symbol
                        pFXDay = Calendar.CurrentCalendarDay(pDay, pSymbol.CCY1, pSymbol.CCY2, True)
                    End If
                    If pNewPriceData IsNot Nothing Then
                        ' Example: when the settings date is unchanged and a text key's calendar
                        ' day has not rolled, the entry is reused. When the settings date is
                        ' newer, or the day has moved, a new snapshot is built.
                        If pNewPriceData.FetchedAt = pNewSvr Then
                            If pkOP.TextValue Is Nothing Then
                                Return pNewPriceData
                            ElseIf pFXDay = pNewPriceData.ExpiresAt Then
                                Return pNewPriceData
                            End If
                        End If
                    End If
                    pPSettings = Nothing
                    If pkOP.TextValue Is Nothing Then
                        ' A date key without a value looks up settings for the default Date.
                        pPSettings = SettingsModels(0).PricesSettings(pkOP.DateValue.GetValueOrDefault())
                    Else
                        pPSettings = SettingsModels(0).PricesSettings(pkOP.TextValue, pFXDay)
                    End If
                    OnPricesUpdated("Model0Cache - after PricesSettings")
                    pNewPriceData = New PriceEntry
                    pNewPriceData.PricesSettings = CType(pPSettings, CPricesSettings).GetSnapshot()
                    pNewPriceData.FetchedAt = pNewSvr
                    pNewPriceData.ExpiresAt = pFXDay
                    ' Overwrites any stale entry under the same key.
                    _accountCache.QuotesByKey(pkOP) = pNewPriceData
                    OnPricesUpdated("Model0Cache - after ModelsData(pkOP) = pNewPriceData")

                    Return pNewPriceData
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Loads lazily on first use and relies on LoadOptionContractData to fill RetiredIds. Later
    ''' calls return the stored list.
    ''' </summary>
    Friend ReadOnly Property BestSettingsFeedsList() As List(Of Integer)
        Get
            SyncLock _accountCache.SyncRoot
                If _accountCache.RetiredIds Is Nothing Then
                    LoadOptionContractData()
                End If
                Return _accountCache.RetiredIds
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Ids below the multiplier pass through unchanged. Larger ids are composite: the quotient is
    ''' used as a configuration key, and each delimited number in the result is added back to the
    ''' id. Example: with multiplier M, id 3M reads key "3", and a value of two parts 1 and 2 gives
    ''' 3M+1 and 3M+2. A Nothing input gives an empty list.
    ''' </summary>
    Friend Function ParseFeedIds2(ByRef pkeyfeeds As ArrayList) As List(Of Integer)
        Dim pBestSettingsfeeds As New List(Of Integer)
        If pkeyfeeds IsNot Nothing Then
            Dim pBTLPFeedID As String = Nothing
            Dim pSymbol As ISymbol = Nothing
            Dim pC As Integer
            Dim pUppLmt As Integer = pkeyfeeds.Count - 1
            Dim pFID As Integer
            Dim pFeedsStr As String
            Dim pFeedsArrL As ArrayList
            Dim pFeedsUppLmt As Integer
            Dim pU As Integer
            Dim pFeedStr As Integer
            For pC = 0 To pUppLmt
                pFID = CInt(pkeyfeeds(pC))
                If pFID >= OptionFeedInfo.BTLP_FEEDID_MULTIPLIER Then
                    If pSymbol Is Nothing Then
                        ' Resolves the account's feed id and symbol once, on the first composite
                        ' id, and reuses them for the rest.
                        ValidateAccount(pBTLPFeedID, pSymbol, True)
                    End If
                    ' CInt on the floating division rounds, with halves going to even, rather than
                    ' truncating, so an id such as 3.5M yields key "4".
                    pFeedsStr = GetConfigurationString(pBTLPFeedID, pSymbol, FeedsAndAccountsDelimitter, CInt(pFID / OptionFeedInfo.BTLP_FEEDID_MULTIPLIER).ToString(), "", #9/9/9999#)
                    ' An empty configuration drops the composite id entirely.
                    If pFeedsStr.Length > 0 Then
                        pFeedsArrL = New ArrayList(ArrayList.Adapter(Split(pFeedsStr, BTLPServiceDelimitter)))
                        pFeedsUppLmt = pFeedsArrL.Count - 1
                        For pU = 0 To pFeedsUppLmt
                            pFeedStr = CInt(pFeedsArrL(pU)) + pFID
                            pBestSettingsfeeds.Add(pFeedStr)
                        Next
                    End If
                Else
                    pBestSettingsfeeds.Add(pFID)
                End If
            Next
        End If
        Return pBestSettingsfeeds
    End Function

    ''' <summary>
    ''' Results are memoized per exact id sequence, so the provider scan runs once per distinct
    ''' list.
    ''' </summary>
    Friend Function MapFeedsToRows(ByVal pFeeds As List(Of Integer)) As List(Of Integer)
        Dim pAllowedFeeds As List(Of Integer)
        Dim pProviders As Hashtable
        Dim pBTLPFeedID As String
        Dim pSymbol As ISymbol
        Dim pPricesKey As String = Nothing
        Dim pSettingsFeedsEnum As IDictionaryEnumerator
        Dim pFeedsProvider As lpRowStruct
        Dim pSettingsFeed As String
        Dim pFeed As Integer
        Dim pFeedInfo As OptionFeedInfo
        SyncLock _accountCache.SyncRoot
            ' The key keeps input order, so the same ids in a different order are cached
            ' separately.
            Dim pFeedStr As String = String.Join(BTLPServiceDelimitter, pFeeds.Select(Function(pID) CStr(pID)).ToArray())
            pAllowedFeeds = Nothing
            If Not _accountCache.IdsByName.TryGetValue(pFeedStr, pAllowedFeeds) Then
                pProviders = _accountCache.GetOrCreateRateCache(Me)._liquidityProviders
                If pProviders IsNot Nothing Then
                    pBTLPFeedID = Nothing
                    pSymbol = Nothing
                    ValidateAccount(pBTLPFeedID, pSymbol, True)
                    pPricesKey = GetConfigurationString(pBTLPFeedID, pSymbol, FeedsAndAccountsDelimitter, BTLPFeedsProviderDescriptorMsgCode, "", #9/9/9999#)
                    pSettingsFeedsEnum = pProviders.GetEnumerator
                    Do While pSettingsFeedsEnum.MoveNext
                        Dim pS As DictionaryEntry = CType(pSettingsFeedsEnum.Current, DictionaryEntry)
                        pFeedsProvider = CType(pS.Value, lpRowStruct)
                        ' A ready, dealer-enabled provider with txnType 1 and the service
                        ' descriptor name short-circuits the scan. If it has a non-blank
                        ' configuration entry and the prices key is empty or the descriptor code,
                        ' the whole input list is allowed.
                        If pFeedsProvider.txnType = 1 And pFeedsProvider.lpName = BTLPServiceDescriptorMsgCode And pFeedsProvider.serviceReady = 1 And pFeedsProvider.dealerEnabled = 1 Then
                            pSettingsFeed = GetConfigurationString(pBTLPFeedID, pSymbol, FeedsAndAccountsDelimitter, pFeedsProvider.lpID.ToString, "", #9/9/9999#)
                            If (pSettingsFeed IsNot Nothing AndAlso pSettingsFeed <> "" AndAlso pSettingsFeed <> Blank) And (pPricesKey Is Nothing OrElse pPricesKey = "" OrElse pPricesKey = BTLPFeedsProviderDescriptorMsgCode) Then
                                pAllowedFeeds = pFeeds
                                Exit Do
                            End If
                        End If
                        ' Otherwise, each active matching provider adds the feeds whose preferred
                        ' feed matches. Base feeds (BaseID = DisplayID) match by BaseID and
                        ' derived feeds match by BTLPFeedID. A feed matched by several providers
                        ' is added several times.
                        If pFeedsProvider.txnType = 1 And pFeedsProvider.active = 1 And pFeedsProvider.dealerEnabled = 1 And pFeedsProvider.serviceReady = 1 Then
                            For Each pFeed In pFeeds
                                pFeedInfo = SettingsFeeds(pFeed)
                                If pAllowedFeeds Is Nothing Then
                                    pAllowedFeeds = New List(Of Integer)
                                End If
                                If pFeedInfo.BaseID = pFeedInfo.DisplayID And pFeedInfo.BaseID = pFeedsProvider.prefSettingsFeed Then
                                    pAllowedFeeds.Add(pFeed)
                                ElseIf Not pFeedInfo.BaseID = pFeedInfo.DisplayID And pFeedInfo.BTLPFeedID = pFeedsProvider.prefSettingsFeed Then
                                    pAllowedFeeds.Add(pFeed)
                                End If
                            Next
                        End If
                    Loop
                    ' With no matches, the full list is used unless the prices key equals the
                    ' descriptor code. In that case an allocated but empty list stays empty, while
                    ' Nothing still falls back to the full list.
                    If Not ((pAllowedFeeds IsNot Nothing AndAlso pAllowedFeeds.Count > 0) Or (pPricesKey IsNot Nothing AndAlso pPricesKey = BTLPFeedsProviderDescriptorMsgCode)) Then
                        pAllowedFeeds = pFeeds
                    ElseIf pAllowedFeeds Is Nothing Then
                        pAllowedFeeds = pFeeds
                    End If
                Else
                    ' Without a provider table there is nothing to filter against.
                    pAllowedFeeds = pFeeds
                End If
                ' The cached object may be the caller's own pFeeds list, so later changes to it
                ' show up in the cache.
                _accountCache.IdsByName(pFeedStr) = pAllowedFeeds
            End If
        End SyncLock
        Return pAllowedFeeds
    End Function

    ''' <summary>
    ''' Creates feed info on demand in the shared cache, so it never returns Nothing and all
    ''' accounts see the same instance per display id.
    ''' </summary>
    Public Function SettingsFeeds(ByVal displayID As Integer) As OptionFeedInfo
        SyncLock _sharedCache.SyncRoot
            Dim pFeedInfo As OptionFeedInfo = Nothing
            If Not _sharedCache.FeedInfoById.TryGetValue(displayID, pFeedInfo) Then
                pFeedInfo = New OptionFeedInfo(displayID)
                _sharedCache.FeedInfoById(displayID) = pFeedInfo
            End If
            Return pFeedInfo
        End SyncLock
    End Function

    ''' <summary>
    ''' Clears only contract quotes; cached feed info is kept.
    ''' </summary>
    Private Sub ClearFeedCache()
        SyncLock _sharedCache.SyncRoot
            _sharedCache.ContractQuotes.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Model number 0 gets a fresh CCompanySettings over model 0's SettingsData bound to the clone.
    ''' Other model numbers reuse this instance's settings object. Holding the lock across creation
    ''' ensures only one clone is created per account number.
    ''' </summary>
    Public Function CloneForAccount(ByVal AccountNumber As String) As ICompanyPrices Implements ICompanyPrices.CloneForAccount
        Dim pCF As ICompanyPrices = Nothing
        SyncLock CType(_accountPrices, ICollection).SyncRoot
            If Not _accountPrices.TryGetValue(AccountNumber, pCF) Then
                pCF = New CCompanyPrices(_remote, AccountNumber, _sharedCache, CType(_prices, CPrices).PriceData, _isLive)
                Dim pmCountsList() As Integer = _settingsModels.ModelNumbers
                Dim pUppLmt As Integer = pmCountsList.GetUpperBound(0)
                Dim pModel As Integer
                For pModel = 0 To pUppLmt
                    If pmCountsList(pModel) = 0 Then
                        Dim pSettingsData As FxOptionCache.PriceBook = CType(_settingsModels(0), CCompanySettings).SettingsData
                        pCF.SettingsModels.Add(New CCompanySettings(pCF, pSettingsData))
                    Else
                        pCF.SettingsModels.Add(_settingsModels(pmCountsList(pModel)))
                    End If
                Next
                CType(pCF.SettingsModels, CCompanySettingsCollection).TrimEntries()
                _accountPrices(AccountNumber) = pCF
            End If
            Return pCF
        End SyncLock
    End Function

    ''' <summary>
    ''' Nothing when there is no remote. Model0Cache's text-key path then fails and returns Nothing
    ''' through its catch.
    ''' </summary>
    Private ReadOnly Property Calendar() As IFXCalendar Implements ICompanyPrices.Calendar
        Get
            If _remote IsNot Nothing Then
                Return _remote.Calendar
            Else
                Return Nothing
            End If
        End Get
    End Property

End Class
End Namespace
