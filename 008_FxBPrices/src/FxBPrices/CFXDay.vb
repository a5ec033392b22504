' Holds one calendar day for one currency, with a holiday flag and name, a volume weight and an
' additive weight modifier, serialized as a data contract under short member names. A weight of
' -999 means unset, and VolWeight then derives one from the business-day rule. Constructors and
' deserialization both start from InitDefault, so omitted fields get the same defaults.
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json

Namespace FxBPrices
    <Serializable()> <DataContract()> Public Class CFXDay
        <DataMember(Name:="d", EmitDefaultValue:=False)> Public Day As Date
        <DataMember(Name:="c", EmitDefaultValue:=False)> Public Currency As String

        <DataMember(Name:="hn", EmitDefaultValue:=False)> Public HolidayName As String
        <DataMember(Name:="h", EmitDefaultValue:=False)> Public IsHoliday As Boolean
        ''' <summary>
        ''' Written even when zero, so an explicit weight of 0 survives a round trip instead of
        ''' reverting to the -999 sentinel.
        ''' </summary>
        <DataMember(Name:="vw")> Private m_volWeight As Double
        <DataMember(Name:="vwm", EmitDefaultValue:=False)> Private m_addVolWeight As Double

        ''' <summary>
        ''' Not a data member, so it is never written out and reads False on a deserialized
        ''' instance.
        ''' </summary>
        Private m_stored As Boolean

        ''' <summary>
        ''' Runs before member values are read, so fields left out of the payload by
        ''' EmitDefaultValue keep InitDefault's values rather than zero.
        ''' </summary>
        <OnDeserializing()> _
        Private Sub OnDeserializingMethod(ByVal ctx As StreamingContext)
            InitDefault()
        End Sub

        Private Sub InitDefault()
            HolidayName = ""
            IsHoliday = False
            m_volWeight = -999
            m_addVolWeight = 0
        End Sub

        Public Sub New(ByVal vDay As Date, ByVal vCurrency As String, ByVal vHolidayName As String, ByVal vIsHoliday As Boolean)
            Me.New(vDay, vCurrency, vHolidayName, vIsHoliday, -999, 0)
        End Sub

        Public Sub New(ByVal h As CFXDay)
            ' Copies the raw field, not VolWeight, so an unset -999 stays unset rather than being
            ' fixed at 1 or 0.
            Me.New(h.Day, h.Currency, h.HolidayName, h.IsHoliday, h.m_volWeight, h.VolWeightModifier)
            Me.Stored = h.Stored
        End Sub

        Public Sub New(ByVal vDay As Date, ByVal vCurrency As String, ByVal vHolidayName As String, ByVal vIsHoliday As Boolean, ByVal vVolWeight As Double, ByVal vVolWeightMod As Double)
            InitDefault()
            Day = vDay
            Currency = vCurrency
            HolidayName = vHolidayName
            IsHoliday = vIsHoliday
            m_volWeight = vVolWeight
            m_addVolWeight = vVolWeightMod
            m_stored = False
        End Sub

        Public Property VolWeightModifier As Double
            Get
                VolWeightModifier = m_addVolWeight
            End Get
            Set(ByVal Value As Double)
                m_addVolWeight = Value
            End Set
        End Property

        Public Property VolWeight As Double
            Get
                ' Values at or below -998 count as unset: unset on a Saturday gives 0, on a
                ' non-holiday Monday gives 1.
                If m_volWeight <= -998 Then
                    If GoodBusinessDay Then
                        VolWeight = 1
                    Else
                        VolWeight = 0
                    End If
                Else
                    VolWeight = m_volWeight
                End If
            End Get
            Set(ByVal Value As Double)
                m_volWeight = Value
            End Set
        End Property

        Public ReadOnly Property GoodBusinessDay As Boolean
            Get
                GoodBusinessDay = False
                ' Only a non-holiday Monday to Friday qualifies.
                If IsHoliday = False And Day.DayOfWeek <> DayOfWeek.Saturday And Day.DayOfWeek <> DayOfWeek.Sunday Then
                    GoodBusinessDay = True
                End If
            End Get
        End Property

        Public Property Stored() As Boolean
            Get
                Stored = m_stored
            End Get
            Set(ByVal Value As Boolean)
                m_stored = Value
            End Set
        End Property

    End Class
End Namespace
