' Carries one option quote: identifiers, symbol, maturity, premium with its currency and date,
' volatility, delta, strike, tradability, validity time and an attached hedge quote. All values
' come in through the single constructor and are then read only through ILPOptionQuote, because
' every property is Private. The fields are never reassigned after construction. Many values are
' nullable, so Nothing marks something the quote did not carry, while premium, volatility and
' tradeable always hold a value.
Imports FxBPricesInterfaces
Imports BridgeTraderInterfaces

Namespace FxBPrices
Public Class CLPOptionQuote
  Implements ILPOptionQuote

  ''' <summary>
  ''' Nullable fields stay Nothing whenever the constructor receives Nothing, so interface callers
  ''' must check HasValue before using them.
  ''' </summary>
  Private m_deliveryDate As Date?
  Private m_delta As Double?
  Private m_maturity As String
  ''' <summary>
  ''' Filled from the constructor's midPrice argument and exposed as midPremium, so the name differs
  ''' between the constructor and the interface.
  ''' </summary>
  Private m_midPremium As Double?
  Private m_premium As Double
  Private m_premiumCurrency As String
  Private m_premiumDate As Date?
  Private m_quoteID As String
  Private m_quoteReqID As String
  Private m_strike As Double?
  Private m_symbol As String
  Private m_tradeable As Boolean
  Private m_tradeDate As Date?
  Private m_tradingSessionID As String
  Private m_validUntil As Date?
  Private m_priceType As PriceValueTypes
  Private m_volatility As Double
  ''' <summary>
  ''' The hedge leg tied to this option, kept as the reference passed in without a null check and
  ''' returned unchanged by the hedge property.
  ''' </summary>
  Private m_hedge As ILPHedgeQuote

  Private ReadOnly Property DeliveryDate As Date? Implements ILPOptionQuote.DeliveryDate
    Get
      Return m_deliveryDate
    End Get
  End Property

  Private ReadOnly Property Delta As Double? Implements ILPOptionQuote.Delta
    Get
      Return m_delta
    End Get
  End Property

  Private ReadOnly Property Maturity As String Implements ILPOptionQuote.Maturity
    Get
      Return m_maturity
    End Get
  End Property

  Private ReadOnly Property midPremium As Double? Implements ILPOptionQuote.midPremium
    Get
      Return m_midPremium
    End Get
  End Property

  Private ReadOnly Property PremiumCurrency As String Implements ILPOptionQuote.PremiumCurrency
    Get
      Return m_premiumCurrency
    End Get
  End Property

  Private ReadOnly Property PremiumDate As Date? Implements ILPOptionQuote.PremiumDate
    Get
      Return m_premiumDate
    End Get
  End Property

  Private ReadOnly Property QuoteID As String Implements ILPOptionQuote.QuoteID
    Get
      Return m_quoteID
    End Get
  End Property

  Private ReadOnly Property QuoteReqID As String Implements ILPOptionQuote.QuoteReqID
    Get
      Return m_quoteReqID
    End Get
  End Property

  Private ReadOnly Property Strike As Double? Implements ILPOptionQuote.Strike
    Get
      Return m_strike
    End Get
  End Property

  Private ReadOnly Property Symbol As String Implements ILPOptionQuote.Symbol
    Get
      Return m_symbol
    End Get
  End Property

  Private ReadOnly Property Tradeable As Boolean Implements ILPOptionQuote.Tradeable
    Get
      Return m_tradeable
    End Get
  End Property

  Private ReadOnly Property TradeDate As Date? Implements ILPOptionQuote.TradeDate
    Get
      Return m_tradeDate
    End Get
  End Property

  Private ReadOnly Property TradingSessionID As String Implements ILPOptionQuote.TradingSessionID
    Get
      Return m_tradingSessionID
    End Get
  End Property

  Private ReadOnly Property validUntil As Date? Implements ILPOptionQuote.validUntil
    Get
      Return m_validUntil
    End Get
  End Property

  ''' <summary>
  ''' Arguments arrive in a different order from the fields and are assigned one to one without
  ''' validation. Although hedge is declared ByRef, the constructor only reads it and never assigns
  ''' it, so the caller's variable is left as it was.
  ''' </summary>
  Public Sub New(PriceType As PriceValueTypes,
                 symbol As String,
                 midPrice As Double?,
                 tradeDate As Date?,
                 quoteID As String,
                 quoteReqID As String,
                 maturity As String,
                 premium As Double,
                 premiumDate As Date?,
                 deliveryDate As Date?,
                 tradingSessionID As String,
                 premiumCurrency As String,
                 volatility As Double,
                 delta As Double?,
                 strike As Double?,
                 tradeable As Boolean,
                 validuntil As Date?,
                 ByRef hedge As ILPHedgeQuote)
    m_priceType = PriceType
    m_quoteID = quoteID
    m_midPremium = midPrice
    m_premiumDate = premiumDate
    m_premiumCurrency = premiumCurrency
    m_symbol = symbol
    m_maturity = maturity
    m_premium = premium
    m_deliveryDate = deliveryDate
    m_tradeDate = tradeDate
    m_quoteReqID = quoteReqID
    m_tradingSessionID = tradingSessionID
    m_volatility = volatility
    m_delta = delta
    m_strike = strike
    m_tradeable = tradeable
    m_validUntil = validuntil
    m_hedge = hedge
  End Sub

  Private ReadOnly Property hedge As ILPHedgeQuote Implements ILPOptionQuote.hedge
    Get
      Return m_hedge
    End Get
  End Property

  Private ReadOnly Property premium As Double Implements ILPOptionQuote.premium
    Get
      Return m_premium
    End Get
  End Property

  Private ReadOnly Property priceType As PriceValueTypes Implements ILPOptionQuote.priceType
    Get
      Return m_priceType
    End Get
  End Property

  Private ReadOnly Property volatility As Double Implements ILPOptionQuote.volatility
    Get
      Return m_volatility
    End Get
  End Property

End Class
End Namespace
