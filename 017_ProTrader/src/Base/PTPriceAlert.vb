' Describes one price alert on a cash product or on an option given by put or call, strike and
' expiry, with a target price and a buy or sell side. The plain public fields carry the alert's
' data, while the derived properties are marked XmlIgnore so that XML serialization skips them.
' The direction in which the price must cross is inferred by comparing the quote at creation with
' the target. ValueWasHit then rounds the current ask (buy) or bid (sell) and tests it against the
' rounded target in that direction. The constructor calls Reset, so a new alert starts from the
' defaults there, stamped with server time.
Namespace Base
Public Class PTPriceAlert
    Public Enum PTPutIndEnum
        orderPut = 1
        orderCall = 2
    End Enum

    Public Enum PTDirection
        above
        below
    End Enum

    ''' <summary>
    ''' Replaced with the looked-up quote row on each option check in ValueWasHit.
    ''' </summary>
    Private mOptionQuoteRow As PTOptionQuoteRow = New PTOptionQuoteRow(Main.ptApplication)

    Public Event OnChange(ByRef alert As PTPriceAlert)

    Public productShortName As String
    Public productLongName As String
    Public isCash As Boolean
    Public optionType As PTPutIndEnum
    Public expiry As DateTime
    Public strike As Double
    Public price As Double
    Public isBuy As Boolean
    Public dateCreated As DateTime
    Public askWhenCreated As Double
    Public bidWhenCreated As Double

    <System.Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property alertID() As String
        Get
            ' Built from the product, the creation time to the millisecond and the option terms,
            ' so two alerts on the same product and terms created in the same millisecond get the
            ' same ID.
            alertID = productShortName & dateCreated.ToString("yyyyMMddHHmmssfff") & isCash & isOption & optionType & strike & expiry
        End Get
    End Property

    <System.Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property isOption() As Boolean
        Get
            isOption = Not isCash
        End Get
    End Property

    <System.Xml.Serialization.XmlIgnore()>
    Public Property isPut() As Boolean
        Get
            ' isPut and isCall both read and write optionType, so setting one to False sets the
            ' other to True.
            isPut = optionType = PTPutIndEnum.orderPut
        End Get
        Set(ByVal value As Boolean)
            If (value) Then
                optionType = PTPutIndEnum.orderPut
            Else
                optionType = PTPutIndEnum.orderCall
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()>
    Public Property isCall() As Boolean
        Get
            isCall = optionType = PTPutIndEnum.orderCall
        End Get
        Set(ByVal value As Boolean)
            If (value) Then
                optionType = PTPutIndEnum.orderCall
            Else
                optionType = PTPutIndEnum.orderPut
            End If
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()>
    Public Property isSell() As Boolean
        Get
            isSell = Not isBuy
        End Get
        Set(ByVal value As Boolean)
            isBuy = Not value
        End Set
    End Property

    Private _popupShown As Boolean

    <System.Xml.Serialization.XmlIgnore()>
    Public Property popupShown() As Boolean
        Get
            Return _popupShown
        End Get
        Set(ByVal value As Boolean)
            _popupShown = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property direction() As PTDirection
        Get
            Dim direct As PTDirection
            If (isBuy) Then
                ' Example: a buy alert with an ask of 1.2050 at creation and a target of 1.2000
                ' gets below and fires once the ask is 1.2000 or less. An equal price gives above,
                ' and so does the default creation quote of 0 with any positive target.
                If (askWhenCreated > price) Then direct = PTDirection.below Else direct = PTDirection.above
            Else
                If (bidWhenCreated > price) Then direct = PTDirection.below Else direct = PTDirection.above
            End If
            direction = direct
        End Get
    End Property

    Public Sub New()
        Reset()
    End Sub

    Public Sub Reset()
        Me.productShortName = ""
        Me.productLongName = ""
        Me.isCash = True
        Me.optionType = PTPutIndEnum.orderCall
        Me.expiry = Main.ptApplication.GetServerTime()
        Me.strike = 0
        Me.price = 0
        Me.isBuy = True
        Me.dateCreated = Main.ptApplication.GetServerTime()
        Me.popupShown = False
        Me.askWhenCreated = 0
        Me.bidWhenCreated = 0
    End Sub

    Public Function ValueWasHit(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices) As Boolean
        Dim prices As FxBPricesInterfaces.IPrices = companyPrice.Prices
        ' Each update describes a single symbol, so updates for other products never trigger this
        ' alert.
        If (prices.Symbol <> productShortName) Then Return False

        Dim ask, bid, value As Double
        If (Me.isOption) Then
            Dim type As FxBPricesInterfaces.fxbOptionType = IIf(isPut, FxBPricesInterfaces.fxbOptionType.fxbOptionTypePut, FxBPricesInterfaces.fxbOptionType.fxbOptionTypeCall)
            mOptionQuoteRow = PricesDataProvider.CurrentPTOptionQuoteRow(ProTrader.Utilities.Conversion.DateTimeToStr(expiry), companyPrice)
            ' Returns False when the quote row has no values for this strike and type.
            If (Not mOptionQuoteRow.GetOptionValues(strike, ask, bid, type, False, DateTime.MinValue)) Then Return False
        Else
            ask = PricesDataProvider.GetUpdatedSpotPrice(companyPrice).Ask
            bid = PricesDataProvider.GetUpdatedSpotPrice(companyPrice).Bid
        End If

        If (isBuy) Then value = ask Else value = bid
        ' The live value and the target are both rounded to the symbol's price precision before
        ' comparing, so small floating-point differences do not block a hit; both comparisons
        ' include equality.
        value = ProTrader.Utilities.Format.RoundPrice(value, prices.Symbol)
        Dim hitValue As Double = ProTrader.Utilities.Format.RoundPrice(price, prices.Symbol)

        If (Me.direction = PTDirection.above) Then
            Return (value >= hitValue)
        Else
            Return (value <= hitValue)
        End If
    End Function

    Public Sub Changed()
        RaiseEvent OnChange(Me)
    End Sub

    ''' <summary>
    ''' Example output: the long name followed by " sell option put" and the formatted rounded
    ''' price.
    ''' </summary>
    Public Function ToShortString() As String
        Dim str As String
        Dim actualPrice As String
        actualPrice = ProTrader.Utilities.Format.FormatPrice(ProTrader.Utilities.Format.RoundPrice(price, productShortName), False)

        str = productLongName
        If (isBuy) Then str &= " buy" Else str &= " sell"
        If (isCash) Then
            str &= " cash"
        Else
            str &= " option"
            If (isPut) Then str &= " put" Else str &= " call"
        End If
        Return str & " " & actualPrice
    End Function
End Class
End Namespace
