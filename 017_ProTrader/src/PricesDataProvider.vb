Imports MibeVanPricesInterfaces

''' <summary>
''' Represents a structure with Bid and Ask values (of the spot price)
''' </summary>
Public Structure SpotPriceData

    ''' <summary>
    ''' Immutable pair of spot bid and ask taken from a single price snapshot.
    ''' </summary>
    Public ReadOnly Bid, Ask As Double

    Public Sub New(bidPrice As Double, askPrice As Double)
        Me.Bid = bidPrice
        Me.Ask = askPrice
    End Sub

End Structure

''' <summary>
''' Provides a single instance of option quotes to be used by all Pro-Trader windows. 
''' </summary>
''' <remarks>
''' Prices created by the PricesDataProvider depend on the currently-selected company's Product Group, and
''' the structure of each product group's position risk matrix (strike increments, volatility cell options,
''' and number of strikes).
''' 
''' Pricing engines for each product group (MIBEVAN, Melrivan, etc.) will register for specific options with specific
''' strikes. 
''' 
''' For example, MELRIVAN strikes for each call, put, or straddle will be twenty strikes--bottom ten and top
''' ten risk matrix points--priced with Base volatility changes from -4 to 2, for a total of 80 options to be 
''' priced for each call, put, or straddle. Call it 128 prices overall for each updated currency pair. MIBEVAN, on the other hand,
''' may be as few as 40 prices per currency pair.
''' 
''' Generally, quotes should be the ones quoted "to the client"--that is, the Executable prices.
''' 
''' In Market Watch views, the actual client price shown is determined by the intersection of the client
''' within the Credit Hierarchy, the currency pair, and the tenor. Each currency pair may have a different
''' pricing engine provide prices. Most price engines will provide Mid, Bid, and Ask prices. However,
''' not all price engines will provide this. Also, the "base" currency price engine may not update as fast
''' and often, but price updates received from currency price engines will have their option prices calculated.
''' </remarks>
Public Class PricesDataProvider

    '''<summary>
    ''' Garbage collection will be invoked every time this number of price updates occur
    ''' </summary>
    Private Shared garbageCollectionCounter As Integer = 0
    ''' <summary>
    ''' Counted only when a symbol's snapshot GUID changes in CurrentOptionQuoteRange. For
    ''' example, with 5 pairs each getting one new snapshot per round, a collection is forced
    ''' after every 5th round.
    ''' </summary>
    Private Shared ReadOnly garbageCollectionPriceUpdateInterval As Integer = 25

    ''' <summary>
    ''' Object used to ensure thread safety when querying a PTOptionQuoteRow
    ''' </summary>
    Private Shared syncLockPTOptionQuoteRowObject As Object = New Object

    ''' <summary>
    ''' Object used to ensure thread safety when creating or getting PTOptionQuote objects.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared syncLockOptionQuoteRangeObject As Object = New Object

    ''' <summary>
    ''' Object used to ensure thread safety when retrieving spot prices from a currency pair.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared syncLockSpotObject As Object = New Object

    ''' <summary>
    ''' Holds the ID of the ICompanyPrices object used when updating the optionQuoteRowCollection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared currentPricePTOptionQuoteRowUpdateIds As New Dictionary(Of String, Guid)

    ''' <summary>
    ''' Holds the ID of the ICompanyPrices object used when updating the optionQuoteRangeCollection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared currentPriceOptionsQuoteRangeUpdateIds As New Dictionary(Of String, Guid)

    ''' <summary>
    ''' Holds the ID of the ICompanyPrices object used when updating the spotPriceCollection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared currentSpotPriceUpdateIds As New Dictionary(Of String, Guid)

    ''' <summary>
    ''' Collection of option quote ranges. Options contain quotes for Puts, Calls, and Straddles across a strike range.
    ''' </summary>
    Private Shared ReadOnly optionQuoteRangeCollection As New Dictionary(Of OptionQuoteRangeKey, IOptionQuoteRange)

    ''' <summary>
    ''' Collection of option quote rows. Rows hold calculated Implied Volatilities for a certain tenor,
    ''' with data needed to calculate option prices quickly.
    ''' 
    ''' This collection is subscribed to price updates from the current company's MIBEVANPrices. When an update is received,
    ''' pricing data (implied volatility) for a specified currency pair is obtained and its companion PTOptionQuoteRow
    ''' object is created or updated. The Option Quote Rows collection will contain the key of the tenor items being displayed in the GUI. 
    ''' </summary>
    Private Shared ReadOnly optionQuoteRowCollection As New Dictionary(Of OptionQuoteRowKey, Base.PTOptionQuoteRow)

    ''' <summary>
    ''' Spot price collection, containing spot prices for currency pairs.
    ''' </summary>
    Private Shared ReadOnly spotPriceCollection As New Dictionary(Of String, SpotPriceData)

    ''' <summary>
    ''' The handlers are attached on first use of the class and never detached. ptApplication
    ''' must already exist at that point.
    ''' </summary>
    Shared Sub New()
        AddHandler ProTrader.Main.Main.ptApplication.OnConfigurationUpdate, AddressOf OnConfigurationUpdate
        AddHandler ProTrader.Main.Main.ptApplication.OnApplicationUpdateSettings, AddressOf OnSettingsUpdate
    End Sub

    ''' <summary>
    ''' Receives updates from the current MIBEVANRemote when <see cref="PTApplication.Start">data is received</see> by a price engine.
    ''' </summary>
    ''' <param name="companyPrice"></param>
    Private Shared Sub OnSettingsUpdate(ByRef companyPrice As MibeVanPricesInterfaces.ICompanyPrices)
        ' companyPrice is dereferenced before the Try, so it must not be Nothing.
        Dim symbol As String = companyPrice.Prices.Symbol
        Try
            'remove existing settings entries when they are changed
            SyncLock syncLockPTOptionQuoteRowObject
                ' Keys are gathered first and removed after the loop, because removing from a
                ' Dictionary while enumerating it throws.
                Dim keysForUpdate As New HashSet(Of OptionQuoteRowKey)
                For Each entry In optionQuoteRowCollection
                    Dim key = entry.Key
                    ' Only this symbol's rows with stale settings are dropped; the next
                    ' CurrentPTOptionQuoteRow call rebuilds a dropped row.
                    If key.Symbol = symbol AndAlso AreLocalSettingsDifferent(companyPrice, key.Tenor, entry.Value) Then
                        keysForUpdate.Add(key)
                    End If
                Next
                If keysForUpdate.Count > 0 Then
                    For Each k In keysForUpdate
                        optionQuoteRowCollection.Remove(k)
                    Next
                End If
            End SyncLock
        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg(String.Format("OnSettingsUpdate({0})", symbol), ex)
        End Try
    End Sub

    ''' <summary>
    ''' A row counts as stale when there is no company price or settings, when the spot
    ''' increment differs, or when the settings entry is newer than the one the row was built
    ''' from.
    ''' </summary>
    Private Shared Function AreLocalSettingsDifferent(companyPrice As MibeVanPricesInterfaces.ICompanyPrices, tenor As String, quoteRow As Base.PTOptionQuoteRow) As Boolean
        If companyPrice Is Nothing Then Return True

        Dim pSetting As MibeVanPricesInterfaces.IPricesSettings = ProTrader.Main.Main.ptApplication.GetCurrentPricesSettings(companyPrice, tenor)
        If pSetting Is Nothing Then Return True
        If pSetting.SettingsData(MibeVanPricesInterfaces.SettingValueTypes.SpotIncrement) <> quoteRow.strikeIncrement Then Return True
        If pSetting.EntryDate > quoteRow.SettingsEntryDate Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Clears all entries from the optionQuoteRowCollection when configuration changes occur.
    ''' </summary>
    Private Shared Sub OnConfigurationUpdate()
        Try
            SyncLock syncLockPTOptionQuoteRowObject
                'remove existing settings entries
                Dim keysForUpdate As New HashSet(Of OptionQuoteRowKey)
                For Each entry In optionQuoteRowCollection
                    Dim key = entry.Key
                    If AreLocalSettingsDifferent(key, entry.Value) Then keysForUpdate.Add(key)
                Next
                If keysForUpdate.Count > 0 Then
                    For Each k In keysForUpdate
                        optionQuoteRowCollection.Remove(k)
                    Next
                End If
            End SyncLock
        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg("OnConfigurationUpdate", ex)
        End Try
    End Sub

    Private Shared Function AreLocalSettingsDifferent(key As OptionQuoteRowKey, value As Base.PTOptionQuoteRow) As Boolean
        ' If this lookup yields Nothing, the row is treated as stale and removed.
        Return AreLocalSettingsDifferent(Models.Application.ApplicationModel.FxbRemoteCurrent.CompanyPrices(key.Symbol), key.Tenor, value)
    End Function


    ''' <summary>
    ''' Retrieves a Pro-Trader Option Quote Row object, which will contain up-to-date prices for all of the strikes for the currency pair and 
    ''' tenor supplied. 
    ''' </summary>
    ''' <param name="tenor"></param>
    ''' <param name="validCompanyPrice"></param>
    ''' <returns></returns>
    ''' <remarks>Also uses SyncLock to ensure synchronization when multi-threading is working with the collection.</remarks>
    Public Shared Function CurrentPTOptionQuoteRow(tenor As String, ByRef validCompanyPrice As MibeVanPricesInterfaces.ICompanyPrices) As Base.PTOptionQuoteRow

        If (validCompanyPrice Is Nothing) Then Return Nothing

        If String.IsNullOrEmpty(tenor) Then Return Nothing

        ' Lock order is the range lock, then this row lock (CurrentOptionQuoteRange calls in
        ' here while holding its own lock). Nothing in this class takes them the other way
        ' round.
        SyncLock syncLockPTOptionQuoteRowObject

            Dim ccySymbol = validCompanyPrice.Prices.Symbol

            ' ensure all quote rows is from same CompanyPrices(fxSymbol) in OptionQuoteRowCollection
            Dim currentPriceUpdateId As Guid
            ' A new snapshot GUID for a symbol drops that symbol's rows for every tenor, so
            ' cached rows never mix snapshots. For example, with EURUSD rows cached for 1M and
            ' 3M, a new GUID removes both, and only the tenors asked for again are rebuilt.
            If Not currentPricePTOptionQuoteRowUpdateIds.TryGetValue(ccySymbol, currentPriceUpdateId) OrElse currentPriceUpdateId <> validCompanyPrice.GUID Then
                Dim keysForUpdate As New HashSet(Of OptionQuoteRowKey)
                For Each key In optionQuoteRowCollection.Keys
                    If key.Symbol = ccySymbol Then
                        keysForUpdate.Add(key)
                    End If
                Next
                If keysForUpdate.Count > 0 Then
                    For Each k In keysForUpdate
                        optionQuoteRowCollection.Remove(k)
                    Next
                End If
                ' The GUID is recorded even when nothing was removed, so the first call for a
                ' symbol registers it.
                currentPricePTOptionQuoteRowUpdateIds.Item(ccySymbol) = validCompanyPrice.GUID
            End If

            ' get the quote row (create a new one and store it if not found)
            Dim requestKey = New OptionQuoteRowKey(tenor, ccySymbol)
            Dim requestQuoteRow As Base.PTOptionQuoteRow = Nothing
            ' The row is created and initialised inside the lock, so concurrent callers for
            ' the same key share one instance.
            If Not optionQuoteRowCollection.TryGetValue(requestKey, requestQuoteRow) Then
                requestQuoteRow = New Base.PTOptionQuoteRow(ProTrader.Main.Main.ptApplication)
                requestQuoteRow.Initialize(tenor, validCompanyPrice, ProTrader.Main.Main.ptApplication.GetServerTime)
                optionQuoteRowCollection.Item(requestKey) = requestQuoteRow
            End If

            Return requestQuoteRow

        End SyncLock

    End Function

    ''' <summary>
    ''' Gets an Option Quote Range from the Option Quote Range collection. 
    ''' </summary>
    ''' <param name="optionType">Must be a fxbOptionType.Put, fxbOptionType.Call, or fxbOptionType.Straddle value.</param>
    ''' <param name="tenor"></param>
    ''' <param name="validCompanyPrice">Must be a valid ICompanyPrice object belonging to the current mibevanRemote collection.</param>
    ''' <returns>Returns an option quote range that can be subscribed and will receive updates when new prices arrive.</returns>
    ''' <remarks></remarks>
    Public Shared Function CurrentOptionQuoteRange(optionType As fxbOptionType, tenor As String, ByRef validCompanyPrice As MibeVanPricesInterfaces.ICompanyPrices) As MibeVanPricesInterfaces.IOptionQuoteRange

        If (validCompanyPrice Is Nothing) Then Return Nothing

        ' The range cache and its GUID map are guarded only by this lock, which also
        ' serialises the garbage collection counter.
        SyncLock syncLockOptionQuoteRangeObject

            Dim ccySymbol = validCompanyPrice.Prices.Symbol

            Dim currentPriceUpdateId As Guid
            If Not currentPriceOptionsQuoteRangeUpdateIds.TryGetValue(ccySymbol, currentPriceUpdateId) OrElse currentPriceUpdateId <> validCompanyPrice.GUID Then
                Dim keysToBeRemoved As New HashSet(Of OptionQuoteRangeKey)

                For Each key In optionQuoteRangeCollection.Keys
                    If (key.Symbol = ccySymbol) Then keysToBeRemoved.Add(key)
                Next

                If keysToBeRemoved.Count > 0 Then
                    For Each k In keysToBeRemoved
                        optionQuoteRangeCollection.Remove(k)
                    Next
                End If

                'Set the ID. Don't return nothing.
                currentPriceOptionsQuoteRangeUpdateIds(ccySymbol) = validCompanyPrice.GUID

                garbageCollectionCounter += 1

                If garbageCollectionCounter = garbageCollectionPriceUpdateInterval Then
                    garbageCollectionCounter = 0
                    ' Optimized mode lets the runtime skip the collection if it judges it
                    ' unproductive.
                    GC.Collect(2, GCCollectionMode.Optimized)
                End If
            End If

            Dim requestKey As OptionQuoteRangeKey = New OptionQuoteRangeKey(tenor, ccySymbol, optionType)
            Dim requestOptionQuoteRange As IOptionQuoteRange = Nothing

            If Not optionQuoteRangeCollection.TryGetValue(requestKey, requestOptionQuoteRange) Then
                ' Takes the row lock while this lock is held. A Nothing or empty tenor returns
                ' Nothing here, so nothing is cached for it.
                Dim currentOptionQuoteRow As Base.PTOptionQuoteRow = CurrentPTOptionQuoteRow(tenor, validCompanyPrice)
                If currentOptionQuoteRow Is Nothing Then Return Nothing

                If optionType = fxbOptionType.Straddle Then
                    requestOptionQuoteRange = currentOptionQuoteRow.newUpdatedOptionQuoteRange(fxbOptionType.Straddle, False, ProTrader.Main.Main.ptApplication.GetServerTime)
                Else
                    requestOptionQuoteRange = currentOptionQuoteRow.newUpdatedOptionQuoteRange(optionType, False, ProTrader.Main.Main.ptApplication.GetServerTime)
                End If

                optionQuoteRangeCollection(requestKey) = requestOptionQuoteRange

            End If

            Return requestOptionQuoteRange

        End SyncLock

    End Function

    ''' <summary>
    ''' Nothing for a structure is a SpotPriceData with Bid and Ask of 0, which callers cannot
    ''' tell apart from a zero quote.
    ''' </summary>
    Public Shared Function GetUpdatedSpotPrice(ByRef validCompanyPrice As MibeVanPricesInterfaces.ICompanyPrices) As SpotPriceData

        If validCompanyPrice Is Nothing Then Return Nothing

        SyncLock syncLockSpotObject

            Dim ccySymbol = validCompanyPrice.Prices.Symbol

            Dim currentPriceUpdateId As Guid
            If Not currentSpotPriceUpdateIds.TryGetValue(ccySymbol, currentPriceUpdateId) OrElse
                        (currentPriceUpdateId <> validCompanyPrice.GUID) Then
                ' Bid and ask are read once per snapshot GUID. Later calls with the same GUID
                ' return the cached pair even if Prices has changed meanwhile.
                spotPriceCollection.Remove(ccySymbol)
                currentSpotPriceUpdateIds(ccySymbol) = validCompanyPrice.GUID
            End If

            ' get the spot price (create a new one and store it if not found)
            Dim spotPrice As SpotPriceData = Nothing
            If Not spotPriceCollection.TryGetValue(ccySymbol, spotPrice) Then
                spotPrice = New SpotPriceData(validCompanyPrice.Prices.PriceData(MibeVanPricesInterfaces.PriceValueTypes.Bid), validCompanyPrice.Prices.PriceData(MibeVanPricesInterfaces.PriceValueTypes.Ask))
                spotPriceCollection(ccySymbol) = spotPrice
            End If

            Return spotPrice

        End SyncLock

    End Function

    ''' <summary>
    ''' Used as a unique key for an Option Quote Range structure, which includes a currency pair, a tenor key, and an option type.
    ''' </summary>
    Private Class OptionQuoteRangeKey
        Implements IEquatable(Of OptionQuoteRangeKey)

        Public ReadOnly Tenor,
            Symbol As String,
            OptionType As fxbOptionType

        Public Sub New(tenor As String, symbol As String, optionType As fxbOptionType)
            Me.Tenor = tenor
            Me.Symbol = symbol
            Me.OptionType = optionType
        End Sub

        Public Overrides Function ToString() As String
            ' Used only for display. For example, "1M", "EURUSD" and an option type with value
            ' 2 give "1MEURUSD2".
            Return String.Format("{0}{1}{2}", Tenor, Symbol, CInt(OptionType).ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return Equals(TryCast(obj, OptionQuoteRangeKey))
        End Function

        Private Overloads Function Equals(other As OptionQuoteRangeKey) As Boolean Implements IEquatable(Of OptionQuoteRangeKey).Equals
            If other Is Nothing Then Return False
            If Me Is other Then Return True
            If Me.Tenor <> other.Tenor Then Return False
            If Me.Symbol <> other.Symbol Then Return False
            If Me.OptionType <> other.OptionType Then Return False

            Return True
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Accumulated in a Long so the arithmetic cannot overflow. Even with three steps,
            ' the magnitude stays around 23² × 2³¹ ≈ 1.1e12, far below the Long range.
            Dim hash As Long = 17

            Try
                hash = hash * 23 + Me.Tenor.GetHashCode()
                hash = hash * 23 + Me.Symbol.GetHashCode()
                hash = hash * 23 + Me.OptionType.GetHashCode()
            Catch ex As Exception
                'Ignore this exception.
            End Try
            ' return offset
            Return ProTrader.Main.Main.LongToIntegerNoOverflow(hash)
        End Function
    End Class

    ''' <summary>
    ''' Value key for a quote row, one per tenor and currency pair, compared by value like
    ''' OptionQuoteRangeKey.
    ''' </summary>
    Private Class OptionQuoteRowKey
        Implements IEquatable(Of OptionQuoteRowKey)

        Public ReadOnly Tenor,
            Symbol As String

        Public Sub New(tenor As String, symbol As String)
            Me.Tenor = tenor
            Me.Symbol = symbol
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0}{1}", Tenor, Symbol)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return Equals(TryCast(obj, OptionQuoteRowKey))
        End Function

        Private Overloads Function Equals(other As OptionQuoteRowKey) As Boolean Implements IEquatable(Of OptionQuoteRowKey).Equals
            If other Is Nothing Then Return False
            If Me Is other Then Return True
            If Me.Tenor <> other.Tenor Then Return False
            If Me.Symbol <> other.Symbol Then Return False

            Return True
        End Function

        Public Overrides Function GetHashCode() As Integer
            Dim hash As Long = 17
            Try
                hash = hash * 23 + Me.Tenor.GetHashCode()
                hash = hash * 23 + Me.Symbol.GetHashCode()
            Catch ex As Exception
                'Ignore this exception.
            End Try
            ' return offset
            Return ProTrader.Main.Main.LongToIntegerNoOverflow(hash)
        End Function
    End Class

End Class
