Namespace Data.BridgeTrader
    ''' <summary>
    ''' Each nested enum has one member, Currency or Spot, at value 0.
    ''' </summary>
    Public Class CSymbol
        Public Enum AssetTypeEnum
            Currency
        End Enum
        Public Enum TenorTypeEnum
            Spot
        End Enum
    End Class
End Namespace
