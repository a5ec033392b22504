' Historical option quote record with the option quote record's behaviour unchanged.
Imports ProTrader.Forms

Namespace workspace
    Public Class PTWorkspaceWinHistoricalOptionQuotes
        Inherits PTWorkspaceWinOptionQuotes

    End Class
End Namespace
