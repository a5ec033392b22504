' Defines the status and interpolation-mode enums and several helper types for cached option data
' inside COptionQuote. These are a list of cache entries, a dictionary with one such list per
' price type, a key that holds either a date or a text, and a comparer that ranks entries. The
' comparer steps through filtering, retrieval status, staleness and the various statuses, then
' falls back to rounded values and sort priority. WriteCacheXml puts an entry's day-cache figures
' and its value onto an XML node as attributes.
Option Strict On
Option Explicit On
Imports FxBPricesInterfaces
Imports System.Runtime
Imports System.Xml

Namespace FxBPrices

    Partial Public Class COptionQuote
        Implements IDisposable
        Implements IOptionQuote


        ''' <summary>
        ''' The comparer below ranks Success first, then OutOfRange ahead of Failed and
        ''' InvalidInterpolationData.
        ''' </summary>
        Public Enum genericStatus
            Failed = 0
            Success = 1
            OutOfRange = 2
            InvalidInterpolationData = 3
        End Enum

        Friend Enum InterpolationMode
            ExactMatch = 1
            InterpolateStandardTenors = 2
            InterpolateNonStandard = 3
        End Enum


        Partial Public Class accountOptionDataCache

            ''' <summary>
            ''' Both branches write the calendar, business and volweight attributes, so the node
            ''' always carries all three plus the value. When there is no day cache, the three are
            ''' written as empty strings.
            ''' </summary>
            Private Sub WriteCacheXml(ByRef node As XmlNode, dayCache As CFXCalendar.dteDayCache, value As Double)
                If dayCache IsNot Nothing Then
                    SetAttribute(node, modSharedFunctions.CalendarAttribute, dayCache.calendar)
                    SetAttribute(node, modSharedFunctions.BusinessAttribute, dayCache.business)
                    SetAttribute(node, modSharedFunctions.VolWeightAttribute, dayCache.volweight)
                Else
                    SetAttribute(node, modSharedFunctions.CalendarAttribute, "")
                    SetAttribute(node, modSharedFunctions.BusinessAttribute, "")
                    SetAttribute(node, modSharedFunctions.VolWeightAttribute, "")
                End If
                SetAttribute(node, modSharedFunctions.ValueAttribute, value)
            End Sub

        End Class


        Public Class accountOptionDataCacheList
            Inherits List(Of accountOptionDataCache)

            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Builds a list that starts with the given entry already in it.
            ''' </summary>
            Public Sub New(item As accountOptionDataCache)
                MyBase.New()
                Me.Add(item)
            End Sub

        End Class

        ''' <summary>
        ''' Holds one cache-entry list for each PriceValueTypes key.
        ''' </summary>
        Private Class CacheListsByPriceType
            Inherits Dictionary(Of PriceValueTypes, accountOptionDataCacheList)

            Public Sub New()
                MyBase.New()
            End Sub

        End Class

        ''' <summary>
        ''' Holds either a date or a text. The setters and the two single-value constructors set one
        ''' value and leave the other Nothing. The parameterless constructor leaves both empty, and
        ''' such a key matches only another empty key.
        ''' </summary>
        Friend Class DateOrTextKey

            Private _dateValue As Date?
            Private _textValue As String

            Public Sub New()
                Me._dateValue = Nothing
                Me._textValue = Nothing
            End Sub

            Public Sub New(text As String)
                Me.New()
                Me._textValue = text
            End Sub

            Public Sub New(value As Date)
                Me.New()
                Me._dateValue = value
            End Sub

            Public ReadOnly Property DateValue As Date?
                Get
                    Return Me._dateValue
                End Get
            End Property

            Public ReadOnly Property TextValue As String
                Get
                    Return Me._textValue
                End Get
            End Property

            Public Sub SetDate(value As Date)
                Me._textValue = Nothing
                Me._dateValue = value
            End Sub

            Public Sub SetText(text As String)
                Me._dateValue = Nothing
                Me._textValue = text
            End Sub

            Public Overrides Function Equals(obj As Object) As Boolean
                ' TryCast gives Nothing for any object that is not a DateOrTextKey, so the typed
                ' overload returns False for it.
                Return Me.Equals(TryCast(obj, DateOrTextKey))
            End Function

            Public Overloads Function Equals(other As DateOrTextKey) As Boolean
                If other Is Nothing Then Return False

                ' A key holding text compares on text alone. Otherwise the dates are compared
                ' and the other key must hold no text.
                If Me._textValue Is Nothing Then
                    If Not Nullable.Equals(Me._dateValue, other.DateValue) OrElse other.TextValue IsNot Nothing Then Return False
                Else
                    If Not String.Equals(Me._textValue, other.TextValue) Then Return False
                End If

                Return True
            End Function

            Public Overrides Function GetHashCode() As Integer
                ' Builds the hash in a Long, starting at 17 and adding each part after multiplying
                ' by 23. A missing date adds the default Date's hash and a missing text adds 1.
                ' The result is narrowed through LongToIntegerNoOverflow, and any exception in the
                ' Catch leaves the partial sum as it stands.
                Dim result As Long = 17
                Try
                    result = result * 23 + Me._dateValue.GetValueOrDefault().GetHashCode()
                    If Me._textValue IsNot Nothing Then
                        result = result * 23 + Me._textValue.GetHashCode()
                    Else
                        result = result * 23 + 1
                    End If
                Catch ex As Exception
                End Try

                Return LongToIntegerNoOverflow(result)
            End Function

        End Class

        ''' <summary>
        ''' Orders cache entries so that a negative result puts x first. Each rule returns as soon
        ''' as the two entries differ on it. In order, entries come first when they are not filtered
        ''' out, then when their status is Retrieved, then when their status is not None, then when
        ''' their settings date is not stale.
        ''' </summary>
        Private Class AccountOptionCacheComparer
            Implements IComparer(Of accountOptionDataCache)

            ''' <summary>
            ''' Number of decimals passed to RoundToDecimals before values are compared. Values that
            ''' are equal after rounding count as a tie and are settled by sortPriority.
            ''' </summary>
            Private ReadOnly _roundingDigits As Integer

            Public Sub New(roundingDigits As Integer)
                Me._roundingDigits = roundingDigits
            End Sub

            Public Function Compare(x As accountOptionDataCache, y As accountOptionDataCache) As Integer Implements IComparer(Of accountOptionDataCache).Compare
                ' Returned when no rule below decides, for example when the price type is not one
                ' of the listed cases.
                Dim result As Integer = -1

                If x.FilteredOut And Not y.FilteredOut Then Return 1
                If Not x.FilteredOut And y.FilteredOut Then Return -1

                If x.status = PriceDataStatus.Retrieved And Not y.status = PriceDataStatus.Retrieved Then Return -1
                If Not x.status = PriceDataStatus.Retrieved And y.status = PriceDataStatus.Retrieved Then Return 1

                If x.status <> PriceDataStatus.None And y.status = PriceDataStatus.None Then Return -1
                If x.status = PriceDataStatus.None And y.status <> PriceDataStatus.None Then Return 1

                If x.settingsDateStale AndAlso Not y.settingsDateStale Then Return 1
                If Not x.settingsDateStale AndAlso y.settingsDateStale Then Return -1

                ' OutOfRange volatility ranks ahead of Failed or InvalidInterpolationData
                ' volatility.
                If x.volatility.Status = genericStatus.OutOfRange And (y.volatility.Status = genericStatus.Failed Or y.volatility.Status = genericStatus.InvalidInterpolationData) Then Return -1
                If y.volatility.Status = genericStatus.OutOfRange And (x.volatility.Status = genericStatus.Failed Or x.volatility.Status = genericStatus.InvalidInterpolationData) Then Return 1

                ' When neither volatility succeeded, the lower sortPriority goes first. This is
                ' decided before the stale settings dates and the remaining statuses are looked
                ' at.
                If Not y.volatility.Status = genericStatus.Success And Not x.volatility.Status = genericStatus.Success And x.sortPriority < y.sortPriority Then Return -1
                If Not y.volatility.Status = genericStatus.Success And Not x.volatility.Status = genericStatus.Success And x.sortPriority > y.sortPriority Then Return 1

                ' Both entries are stale here, so the later settings date goes first.
                If x.settingsDateStale AndAlso y.settingsDateStale AndAlso x.settingsDate < y.settingsDate Then Return 1
                If x.settingsDateStale AndAlso y.settingsDateStale AndAlso x.settingsDate > y.settingsDate Then Return -1

                ' At this point both entries have the same staleness. When neither is stale,
                ' successful volatility wins here. Stale entries with equal dates skip this and
                ' reach the volatility check further down.
                If Not y.settingsDateStale AndAlso Not x.volatility.Status = genericStatus.Success AndAlso y.volatility.Status = genericStatus.Success Then Return 1
                If Not x.settingsDateStale AndAlso Not y.volatility.Status = genericStatus.Success AndAlso x.volatility.Status = genericStatus.Success Then Return -1

                ' The remaining status ties are broken in this order: delta, then dte, then
                ' volatility, then strike.
                If x.deltaStatus = genericStatus.Success And Not y.deltaStatus = genericStatus.Success Then Return -1
                If Not x.deltaStatus = genericStatus.Success And y.deltaStatus = genericStatus.Success Then Return 1

                If x.dteStatus = genericStatus.Success And Not y.dteStatus = genericStatus.Success Then Return -1
                If Not x.dteStatus = genericStatus.Success And y.dteStatus = genericStatus.Success Then Return 1

                If x.volatility.Status = genericStatus.Success And Not y.volatility.Status = genericStatus.Success Then Return -1
                If Not x.volatility.Status = genericStatus.Success And y.volatility.Status = genericStatus.Success Then Return 1

                If x.strikeStatus = genericStatus.Success And Not y.strikeStatus = genericStatus.Success Then Return -1
                If Not x.strikeStatus = genericStatus.Success And y.strikeStatus = genericStatus.Success Then Return 1


                Dim xVal = RoundToDecimals(x.value.Raw, Me._roundingDigits)
                Dim yVal = RoundToDecimals(y.value.Raw, Me._roundingDigits)

                ' When the rounded values are equal, the lower sortPriority goes first. Equal
                ' priority returns 0.
                If yVal = xVal And x.sortPriority < y.sortPriority Then Return -1
                If yVal = xVal And x.sortPriority > y.sortPriority Then Return 1

                If yVal = xVal Then Return 0

                ' Only x's price type picks the direction. For Delta, Vega and Volatility the
                ' larger value goes first, so x=0.25 and y=0.30 returns 1. For Premium and PV01
                ' the smaller value goes first, so the same pair returns -1 through result. For
                ' Other the entries tie.
                Select Case x.priceTypeForSort
                    Case PriceValueTypes.Delta
                        If Not yVal <= xVal Then Return 1
                    Case PriceValueTypes.Vega
                        If Not yVal <= xVal Then Return 1
                    Case PriceValueTypes.Volatility
                        If Not yVal <= xVal Then Return 1
                    Case PriceValueTypes.Premium
                        If yVal < xVal Then Return 1
                    Case PriceValueTypes.Other
                        Return 0
                    Case PriceValueTypes.PV01
                        If Not yVal >= xVal Then Return 1
                End Select

                Return result

            End Function
        End Class

    End Class

End Namespace
