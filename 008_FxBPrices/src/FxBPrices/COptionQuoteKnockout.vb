' Prices a knockout quote as its intrinsic value against the barrier, with volatility, both
' interest rates, price increment and minimum spread set to zero.
Namespace FxBPrices
Public Class COptionQuoteKnockout
   Inherits COptionQuote

   Public Sub New(ByRef r As FxBPricesInterfaces.ICompanyPrices, ByVal x As Date?, ByVal y As Double)
      MyBase.New(r, x, Nothing)
      Barrier = y
      Me.SetOverrideFeeds(997.ToString)
      Me.OverrideVolatility = 0
      Me.OverrideDomesticInterest = 0
      Me.OverrideForeignInterest = 0
   End Sub

   Public Property Barrier As Double
   Protected Overrides Function calculateRawPremium(ByVal underlyingSpotRate As Double, ByVal strike As Double, ByVal dte As Double, ByVal vol As Double, ByVal ir As InterestRates, ByVal daysInYear As Integer) As Double
      ' A call pays spot minus barrier and any other type pays barrier minus spot; spot 1.10 and
      ' barrier 1.05 give a call 0.05.
      If Me.internalOptionType = FxBPricesInterfaces.fxbOptionType.dloCall Then
         calculateRawPremium = underlyingSpotRate - Me.Barrier
      Else
         calculateRawPremium = Me.Barrier - underlyingSpotRate
      End If
      ' A negative value is floored to zero, so the premium is never below zero.
      If calculateRawPremium < 0 Then
         calculateRawPremium = 0
      End If
   End Function


   ''' <summary>
   ''' Zero for every price type.
   ''' </summary>
   Protected Overrides Function GetPriceIncrement(pricetype As FxBPricesInterfaces.PriceValueTypes) As Double
      Return 0
   End Function

   Protected Overrides Function GetMinSpread(settings As FxBPricesInterfaces.IPricesSettings) As Double
      Return 0
   End Function


End Class
End Namespace
