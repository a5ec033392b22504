' Holds one hedge quote (amount, amount currency, rate, delivery date, hedge type, buy indicator)
' that is fixed at construction and can be read only through ILPHedgeQuote, because every property
' is Private. The DataContract attributes let the DataContractSerializer write and restore the six
' private fields under their short Name values.
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces

Namespace FxBPrices
<System.Runtime.Serialization.DataContract()> Public Class CLPHedgeQuote
  Implements FxBPricesInterfaces.ILPHedgeQuote
  ''' <summary>
  ''' The wire name comes from Name, not from the field name: renaming a field keeps stored data
  ''' readable, but changing a Name leaves older data no longer filling that field. Deserialization
  ''' sets these fields directly without running New.
  ''' </summary>
  <System.Runtime.Serialization.DataMember(Name:="amount")> Private m_amount As Double
  <System.Runtime.Serialization.DataMember(Name:="amountcur")> Private m_currency As String
  <System.Runtime.Serialization.DataMember(Name:="delivery")> Private m_delivery As Date
  <System.Runtime.Serialization.DataMember(Name:="hedgetype")> Private m_hedgetype As HedgeType
  <System.Runtime.Serialization.DataMember(Name:="rate")> Private m_rate As Double
  <System.Runtime.Serialization.DataMember(Name:="buyind")> Private m_buyind As BridgeTraderInterfaces.BridgeTraderBuyIndicator
  ''' <summary>
  ''' Arguments come in a different order from the fields (type, amount, currency, rate, delivery,
  ''' buy indicator) and are stored without any checks.
  ''' </summary>
  Public Sub New(Type As HedgeType, Amount As Double, Currency As String, Rate As Double, Delivery As Date, Buyind As BridgeTraderInterfaces.BridgeTraderBuyIndicator)
    m_hedgetype = Type
    m_amount = Amount
    m_currency = Currency
    m_rate = Rate
    m_delivery = Delivery
    m_buyind = Buyind
  End Sub

  Private ReadOnly Property Amount As Double Implements FxBPricesInterfaces.ILPHedgeQuote.Amount
    Get
      Return m_amount
    End Get
  End Property

  Private ReadOnly Property AmountCurrency As String Implements FxBPricesInterfaces.ILPHedgeQuote.AmountCurrency
    Get
      Return m_currency
    End Get
  End Property

  Private ReadOnly Property Delivery As Date Implements FxBPricesInterfaces.ILPHedgeQuote.Delivery
    Get
      Return m_delivery
    End Get
  End Property

  Private ReadOnly Property HedgeTradeType As HedgeType Implements FxBPricesInterfaces.ILPHedgeQuote.HedgeTradeType
    Get
      Return m_hedgetype
    End Get
  End Property

  Private ReadOnly Property Rate As Double Implements FxBPricesInterfaces.ILPHedgeQuote.Rate
    Get
      Return m_rate
    End Get
  End Property

  Private ReadOnly Property BuyIndicator As BridgeTraderBuyIndicator Implements FxBPricesInterfaces.ILPHedgeQuote.BuyIndicator
    Get
      Return m_buyind
    End Get
  End Property
End Class
End Namespace
