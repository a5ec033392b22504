' Holds the outcome of a trade request and exposes it through IOrderResult. Values arrive in one
' of two ways: LoadXml walks the children of a tradeResponse element and hands each element name
' and text to LoadString, which maps the key onto a field; or a serializer fills the fields
' directly by their DataMember names, which use the same key strings as the Json constants.
' Initialize runs both from the constructor and before deserialization, so the exception message
' starts empty either way. SetExceptionMessage and SetOriginalClientOrderID patch the result after
' loading, and most interface members are private implementations reachable only through
' IOrderResult.
Imports System.Xml
Imports System.Web
Imports Newtonsoft.Json
Imports BridgeTraderInterfaces
Imports System.Runtime.Serialization

''' <summary>
''' Opt-in serialization means only members marked DataMember are read or written; EmitDefaultValue
''' False leaves out zero numbers, null strings and a zero buy indicator.
''' </summary>
<DataContract, JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
Public Class COrderResult
    Implements IOrderResult


#Region "Declarations"
    ''' <summary>
    ''' Element name that LoadXml looks for; the name check in LoadXml also spells out the same
    ''' literal, so both must change together.
    ''' </summary>
    Private Const TraderTwoRequestUpdate As String = "tradeResponse"
    ''' <summary>
    ''' Keys that LoadString switches on; each matches the Name of the corresponding DataMember
    ''' below, so an XML element and a JSON property with the same key land in the same field.
    ''' </summary>
    Friend Const JsonActivitySuccess As String = "activity_success"
    Friend Const JsonActivitySuccessText As String = "activity_success_text"
    Friend Const JsonTransactionNumber As String = "transaction_number"
    Friend Const JsonSettledPrice As String = "settled_price"
    Friend Const JsonProcessedInd As String = "processedind"
    Friend Const JsonValidStrike As String = "valid_strike"
    Friend Const JsonRequestedMinimumValue As String = "requested_min"
    Friend Const JsonRequestedMaximumValue As String = "requested_max"
    Friend Const JsonGroupTransactionNumber As String = "group_transaction_number"
    Friend Const JsonDecimalPlaces As String = "decimal_places"
    Friend Const JsonGroupOpenOrderNumber As String = "open_group_order_number"
    Friend Const JsonCustomerID As String = "person_number"
    Friend Const JsonCurrencySymbol As String = "currency_symbol"
    Friend Const JsonOpenOrderNumber As String = "open_order_number"
    Friend Const JsonClientOrderId As String = "client_order_id"
    Friend Const JsonMultilegID As String = "multileg_id"
    Friend Const JsonBuyIndicator As String = "buyind"
    Friend Const JsonLPID As String = "lp_name"
    Friend Const JsonPBID As String = "pb_name"
    ''' <summary>
    ''' Set only through SetExceptionMessage and reset to Nothing by Initialize.
    ''' </summary>
    <DataMember(Name:="exception", EmitDefaultValue:=False)> Private m_ExceptionMessage As String = Nothing
    <DataMember(Name:="activity_success")> Private m_ActivitySuccess As Integer
    <DataMember(Name:="activity_success_text")> Private m_ActivitySuccessText As String
    <DataMember(Name:="transaction_number", EmitDefaultValue:=False)> Private m_TransactionNumber As Integer
    ''' <summary>
    ''' Nullable so a missing price stays distinct from zero inside the object, though SettledPrice
    ''' reports both as 0.
    ''' </summary>
    <DataMember(Name:="settled_price", EmitDefaultValue:=False)> Private m_SettledPrice As Double?
    ''' <summary>
    ''' StringEnumConverter writes the enum member name rather than its number, and the value is
    ''' always emitted because EmitDefaultValue is left on.
    ''' </summary>
    <DataMember(Name:="processedind")> <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> Private m_ProcessedInd As BridgeTraderProcessIndicator
    <DataMember(Name:="valid_strike", EmitDefaultValue:=False)> Private m_ValidStrike As Integer
    <DataMember(Name:="requested_min", EmitDefaultValue:=False)> Private m_RequestedMin As Double
    <DataMember(Name:="requested_max", EmitDefaultValue:=False)> Private m_RequestedMax As Double
    <DataMember(Name:="group_transaction_number", EmitDefaultValue:=False)> Private m_GroupTransactionNumber As Integer
    <DataMember(Name:="decimal_places", EmitDefaultValue:=False)> Private m_DecimalPlaces As Integer
    <DataMember(Name:="open_group_order_number", EmitDefaultValue:=False)> Private m_OpenGroupOrderNumber As Integer
    <DataMember(Name:="person_number", EmitDefaultValue:=False)> Private m_PersonNumber As Integer
    <DataMember(Name:="currency_symbol", EmitDefaultValue:=False)> Private m_CurrencySymbol As String
    <DataMember(Name:="open_order_number", EmitDefaultValue:=False)> Private m_OpenOrderNumber As Integer
    <DataMember(Name:="client_order_id", EmitDefaultValue:=False)> Private m_ClientOrderID As String
    <DataMember(Name:="multileg_id", EmitDefaultValue:=False)> Private m_MultilegID As String
    <DataMember(Name:="buyind", EmitDefaultValue:=False), JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))> Private m_BuyIndicator As BridgeTraderBuyIndicator = 0
    <DataMember(Name:="lp_name", EmitDefaultValue:=False)> Private m_liquidityProvider As String
    <DataMember(Name:="pb_name", EmitDefaultValue:=False)> Private m_primeBroker As String


#End Region

#Region "IOrderResult Implementation"

    Public ReadOnly Property BuyIndicator As BridgeTraderBuyIndicator Implements IOrderResult.BuyIndicator
        Get
            Return m_BuyIndicator
        End Get
    End Property
    Public ReadOnly Property MultilegID As String Implements IOrderResult.MultilegID
        Get
            Return m_MultilegID
        End Get
    End Property

    ''' <summary>
    ''' Private implementation, so callers reach it only through IOrderResult.
    ''' </summary>
    Private ReadOnly Property ClientOrderID() As String Implements BridgeTraderInterfaces.IOrderResult.ClientOrderID
        Get
            Return m_ClientOrderID
        End Get
    End Property

    Public Sub New()
        Initialize()
    End Sub

    Private Sub Initialize()
        m_ExceptionMessage = Nothing
    End Sub

    ''' <summary>
    ''' Serializers can create the object without running New, so this callback runs before the
    ''' members are filled and repeats the constructor's reset.
    ''' </summary>
    <OnDeserializing>
    Private Sub OnDeserializing(ByVal context As StreamingContext)
        Initialize()
    End Sub

    ''' <summary>
    ''' Accepts either the tradeResponse element itself or a parent that holds it as a direct child.
    ''' A null node, or a parent lacking that child, makes it throw, quoting the node's outer XML or
    ''' the text Nothing.
    ''' </summary>
    Friend Sub LoadXml(ByVal s As XmlNode)
        Dim j As XmlNode = s
        Dim xmlText As String = "Nothing"
        If s IsNot Nothing Then
            If s.Name <> "tradeResponse" Then j = s.SelectSingleNode(TraderTwoRequestUpdate)
            xmlText = s.OuterXml
        End If
        If j Is Nothing Then Throw New Exception("Invalid xml node in LoadXml: " & xmlText & ".")

        ' Every child node is handed over in document order, so a repeated key leaves the last
        ' value, except lp_name and pb_name, where a later empty value keeps the earlier one.
        For Each e As XmlNode In j
            LoadString(e.Name, e.InnerText)
        Next
    End Sub

    ''' <summary>
    ''' Maps one key and its text onto a field; unknown keys fall through Case Else and change
    ''' nothing. Numeric keys go through ParseInteger or ParseDouble with 0 as the second argument.
    ''' </summary>
    Friend Sub LoadString(ByVal s As String, ByVal v As String)
        Select Case s
            Case JsonActivitySuccess
                m_ActivitySuccess = ParseInteger(v, 0)
            Case JsonDecimalPlaces
                m_DecimalPlaces = ParseInteger(v, 0)
            Case JsonGroupOpenOrderNumber
                m_OpenGroupOrderNumber = ParseInteger(v, 0)
            Case JsonCustomerID
                m_PersonNumber = ParseInteger(v, 0)
            Case JsonActivitySuccessText
                m_ActivitySuccessText = v
            Case JsonValidStrike
                m_ValidStrike = ParseInteger(v, 0)
            Case JsonCurrencySymbol
                m_CurrencySymbol = v
            Case JsonGroupTransactionNumber
                m_GroupTransactionNumber = ParseInteger(v, 0)
            Case JsonRequestedMaximumValue
                m_RequestedMax = ParseDouble(v, 0)
            Case JsonRequestedMinimumValue
                m_RequestedMin = ParseDouble(v, 0)
            Case JsonSettledPrice
                ' A Nothing value clears the price to null, which SettledPrice then reports as 0.
                If v Is Nothing Then m_SettledPrice = Nothing Else m_SettledPrice = ParseDouble(v, 0)
            Case JsonTransactionNumber
                m_TransactionNumber = ParseInteger(v, 0)
            Case JsonBuyIndicator
                ' The number is cast straight to the enum, so a value such as 7 is kept even if
                ' the enum defines no member for it.
                m_BuyIndicator = CType(ParseInteger(v, 0), BridgeTraderBuyIndicator)
            Case JsonOpenOrderNumber
                m_OpenOrderNumber = ParseInteger(v, 0)
            Case JsonClientOrderId
                m_ClientOrderID = v
            Case JsonMultilegID
                ' An empty value stores Nothing rather than an empty string; under VB string
                ' comparison a Nothing value takes the same branch.
                If v <> "" Then m_MultilegID = v Else m_MultilegID = Nothing
            Case JsonProcessedInd
                ' Unlike the other numeric keys this uses CInt directly, so text that is not a
                ' number raises an exception out of LoadString and LoadXml instead of falling back
                ' to a default.
                m_ProcessedInd = CInt(v)
            Case JsonLPID
                ' Empty or missing text leaves any earlier provider name in place.
                If Not String.IsNullOrEmpty(v) Then m_liquidityProvider = v
            Case JsonPBID
                If Not String.IsNullOrEmpty(v) Then m_primeBroker = v
            Case Else
        End Select

    End Sub
#End Region

#Region "Local Additional Functions"

    ''' <summary>
    ''' Records an error raised outside the normal response. If no activity text has been loaded
    ''' yet, it also sets that text to AsynchronousException, but it never overwrites an existing
    ''' text.
    ''' </summary>
    Public Sub SetExceptionMessage(ByVal message As String)

        m_ExceptionMessage = message

        If m_ActivitySuccessText Is Nothing Then

            m_ActivitySuccessText = "AsynchronousException"

        End If

    End Sub
    ''' <summary>
    ''' Replaces whatever client_order_id the response supplied, so calling it after loading makes
    ''' the given ID win.
    ''' </summary>
    Friend Sub SetOriginalClientOrderID(ByVal pID As String)
        m_ClientOrderID = pID
    End Sub

#End Region

#Region "Exposed Properties"
    Public ReadOnly Property ActivitySuccessText As String Implements IOrderResult.ActivitySuccessText
        Get
            Return m_ActivitySuccessText
        End Get
    End Property

    Public ReadOnly Property ExceptionMessage As String Implements IOrderResult.ExceptionMessage
        Get
            Return m_ExceptionMessage
        End Get
    End Property

    Public ReadOnly Property LiquidityProvider As String Implements IOrderResult.LiquidityProvider
        Get
            Return m_liquidityProvider
        End Get
    End Property

    Public ReadOnly Property PrimeBroker As String Implements IOrderResult.PrimeBroker
        Get
            Return m_primeBroker
        End Get
    End Property

#End Region

#Region "Exposed Properties/Methods"

    Private ReadOnly Property DecimalPlaces() As Integer Implements BridgeTraderInterfaces.IOrderResult.DecimalPlaces
        Get
            Return m_DecimalPlaces
        End Get
    End Property

    ''' <summary>
    ''' The Integer field is returned as String through implicit conversion, so 1234 becomes "1234"
    ''' and an unset number becomes "0".
    ''' </summary>
    Private ReadOnly Property GroupOpenTransactionNumber() As String Implements BridgeTraderInterfaces.IOrderResult.GroupOpenTransactionNumber
        Get
            Return m_OpenGroupOrderNumber
        End Get
    End Property

    Private ReadOnly Property GroupTransactionNumber() As String Implements BridgeTraderInterfaces.IOrderResult.GroupTransactionNumber
        Get
            Return m_GroupTransactionNumber
        End Get
    End Property

    Private ReadOnly Property ProcessIndicator() As BridgeTraderProcessIndicator Implements BridgeTraderInterfaces.IOrderResult.ProcessIndicator
        Get
            Return m_ProcessedInd
        End Get
    End Property

    Private ReadOnly Property RequestedMaximumValue() As Double Implements BridgeTraderInterfaces.IOrderResult.RequestedMaximumValue
        Get
            Return m_RequestedMax
        End Get
    End Property

    Private ReadOnly Property RequestedMinimumValue() As Double Implements BridgeTraderInterfaces.IOrderResult.RequestedMinimumValue
        Get
            Return m_RequestedMin
        End Get
    End Property

    Private ReadOnly Property SettledPrice() As Double Implements BridgeTraderInterfaces.IOrderResult.SettledPrice
        Get
            ' A null price reads as 0, the same as a settled price of zero.
            Return m_SettledPrice.GetValueOrDefault(0)
        End Get
    End Property

    Private ReadOnly Property Success() As Boolean Implements BridgeTraderInterfaces.IOrderResult.Success
        Get
            ' Only code 1 counts as success: activity_success of 1 gives True, while 0 or 2 give
            ' False, and SuccessCode still returns the raw 2.
            If m_ActivitySuccess = 1 Then Return True Else Return False
        End Get
    End Property

    Private ReadOnly Property SuccessCode() As Integer Implements BridgeTraderInterfaces.IOrderResult.SuccessCode
        Get
            Return m_ActivitySuccess
        End Get
    End Property

    ''' <summary>
    ''' Converted from Integer like the group numbers, so a missing transaction number reads as "0",
    ''' not Nothing.
    ''' </summary>
    Private ReadOnly Property TransactionNumber() As String Implements BridgeTraderInterfaces.IOrderResult.TransactionNumber
        Get
            Return m_TransactionNumber
        End Get
    End Property

    Private ReadOnly Property ValidStrikeCode() As Integer Implements BridgeTraderInterfaces.IOrderResult.ValidStrikeCode
        Get
            Return m_ValidStrike
        End Get
    End Property

    Private ReadOnly Property Currency() As String Implements BridgeTraderInterfaces.IOrderResult.Currency
        Get
            Return m_CurrencySymbol
        End Get
    End Property

    ''' <summary>
    ''' Same implicit Integer-to-String conversion; an absent person_number reads as "0".
    ''' </summary>
    Private ReadOnly Property PersonNumber() As String Implements BridgeTraderInterfaces.IOrderResult.PersonNumber
        Get
            Return m_PersonNumber
        End Get
    End Property

    ''' <summary>
    ''' Same conversion; an open order number of 0 means none was loaded or the response sent 0.
    ''' </summary>
    Private ReadOnly Property OpenOrderNumber() As String Implements BridgeTraderInterfaces.IOrderResult.OpenOrderNumber
        Get
            Return m_OpenOrderNumber
        End Get
    End Property



#End Region

End Class
