''' <summary>The symbols that a new Spot, CFD or Options quote window starts with.</summary>
Public NotInheritable Class PTDefaultQuotes
    Public Enum QuoteTypes
        CreateNew
        Spot
        CFD
        Options
    End Enum

    Public Enum QuoteGridTypes
        CreateNew
        Spot
        CFD
    End Enum

    Public Shared ReadOnly SpotQuoteList As New List(Of String) From {"EURUSD", "GBPUSD", "USDJPY", "USDCHF", "AUDUSD", "USDCAD", "EURGBP", "EURJPY"}
    Public Shared ReadOnly DCFDQuoteList As New List(Of String) From {"GER40", "US30", "UK100", "XAUUSD"}
    ''' <summary>Symbol and its long name.</summary>
    Public Shared ReadOnly OptionsDictionary As New Dictionary(Of String, String) From {{"EURUSD", "EUR/USD"}, {"GBPUSD", "GBP/USD"}, {"USDJPY", "USD/JPY"}}
End Class
