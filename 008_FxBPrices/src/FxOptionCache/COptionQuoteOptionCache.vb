' Caches option quote data in a dictionary keyed by option type, tenor list, expiry and two
' optional price values. OptionCacheKey supplies value equality and hashing, so a key built from
' equal inputs finds the same slot. GetOrCreateEntry builds such a key, returns the existing
' OptionCacheEntry or inserts an empty one, then stamps its access time. Each entry holds
' per-price-type dictionaries and its own SyncRoot object.
Option Strict On
Option Explicit On
Option Infer Off

Imports FxBPricesInterfaces
Imports System.Collections.Generic

Namespace FxOptionCache

    Friend Class OptionCacheKey
        'contains the level as input
        Public ReadOnly Bid As Nullable(Of Double)
        Public ReadOnly Ask As Nullable(Of Double)
        Public ReadOnly Expiry As Date
        Public ReadOnly Tenors As List(Of Integer)
        Public ReadOnly OptionType As FxBPricesInterfaces.fxbOptionType

        ''' <summary>
        ''' The amount argument is stored in Bid and level in Ask. A Nothing tenor list becomes an
        ''' empty list, so Equals and GetHashCode never meet Nothing. The list is kept by reference,
        ''' so changing it after insertion changes the key's hash.
        ''' </summary>
        Public Sub New(ByVal optionSide As fxbOptionType, ByVal optionAccounts As List(Of Integer), ByVal expiration As Date, ByVal amount As Double?, level As Double?)
            Me.Bid = amount
            Me.Ask = level
            If (optionAccounts Is Nothing) Then
                Me.Tenors = New List(Of Integer)
            Else
                Me.Tenors = optionAccounts
            End If
            Me.Expiry = expiration
            Me.OptionType = optionSide
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return (Me.Equals(TryCast(obj, OptionCacheKey)))
        End Function

        Public Overloads Function Equals(ByVal obj As OptionCacheKey) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If Object.ReferenceEquals(Me, obj) Then
                Return True
            End If
            Dim amount As Nullable(Of Double) = Me.Bid
            Dim objamount As Nullable(Of Double) = obj.Bid
            Dim level As Nullable(Of Double) = Me.Ask
            Dim objlevel As Nullable(Of Double) = obj.Ask
            ' Missing values compare through sentinels: an absent Bid equals a Bid of -1, and an
            ' absent Ask equals -999. Tenors must match in order, so {1,2} differs from {2,1}.
            Return (amount.GetValueOrDefault(-1) = objamount.GetValueOrDefault(-1)) AndAlso (level.GetValueOrDefault(-999) = objlevel.GetValueOrDefault(-999)) AndAlso _
                (Me.Expiry = obj.Expiry) AndAlso _
                (Enumerable.SequenceEqual(Of Integer)(Me.Tenors, obj.Tenors)) AndAlso (Me.OptionType = obj.OptionType)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' The hash is built in a Long and only narrowed at the end. Any exception inside the
            ' Try leaves the hash at its last value.
            Dim hash As Long = 17
            Try
                hash = (hash * 23) + Me.Bid.GetValueOrDefault(-1).GetHashCode
                hash = (hash * 23) + Me.Ask.GetValueOrDefault(-999).GetHashCode
                hash = (hash * 23) + Me.Expiry.GetHashCode
                hash = (hash * 23) + Me.OptionType.GetHashCode
                For Each obj As Integer In Me.Tenors
                    ' Once the hash leaves Integer range, the remaining tenors are ignored. Equal
                    ' keys still get equal hashes, because their tenor sequences are identical.
                    If hash > Integer.MaxValue OrElse hash < Integer.MinValue Then
                        Exit For
                    End If
                    hash = (hash * 23) + obj.GetHashCode
                Next
            Catch
            End Try
            Return FxBPrices.modSharedFunctions.LongToIntegerNoOverflow(hash)
        End Function
    End Class


    Friend Class OptionCache
        Inherits Dictionary(Of OptionCacheKey, OptionCacheEntry)

        ''' <summary>
        ''' Set once when the cache is built, unlike the per-entry LastAccessUtc.
        ''' </summary>
        Public ReadOnly CreatedUtc As Date

        Public Sub New()
            CreatedUtc = Date.UtcNow
        End Sub

        ''' <summary>
        ''' Argument order differs from the OptionCacheKey constructor, which takes optionSide
        ''' first.
        ''' </summary>
        Friend Function GetOrCreateEntry(ByVal optionAccounts As List(Of Integer), ByVal optionSide As fxbOptionType, ByVal expiration As Date, ByVal amount As Double?, level As Double?) As OptionCacheEntry
            Dim v As OptionCacheEntry = Nothing
            Dim key As New OptionCacheKey(optionSide, optionAccounts, expiration, amount, level)
            If Not Me.TryGetValue(key, v) Then
                v = New OptionCacheEntry
                Me.Item(key) = v
            End If
            ' Runs on both a hit and a miss, so a new entry gets its time set twice.
            v.LastAccessUtc = Date.UtcNow
            Return v
        End Function

    End Class

    Friend Class OptionCacheEntry

        Public AccountDataLevels As Dictionary(Of FxBPricesInterfaces.PriceValueTypes, FxBPrices.COptionQuote.accountOptionDataCacheList)
        Public PriceLevels As Dictionary(Of FxBPricesInterfaces.PriceValueTypes, FxBPrices.COptionQuote.priceDataLevels)
        Public LastAccessUtc As Date
        Public SyncRoot As Object

        Public Sub New()
            AccountDataLevels = New Dictionary(Of FxBPricesInterfaces.PriceValueTypes, FxBPrices.COptionQuote.accountOptionDataCacheList)
            PriceLevels = New Dictionary(Of FxBPricesInterfaces.PriceValueTypes, FxBPrices.COptionQuote.priceDataLevels)
            LastAccessUtc = Date.UtcNow
            SyncRoot = New Object
        End Sub

    End Class


End Namespace
