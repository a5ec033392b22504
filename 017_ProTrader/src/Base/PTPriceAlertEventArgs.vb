' Carries the PTPriceAlert whose target was reached to TargetReached handlers as a read-only
' property.
Namespace Base
Public Class PTPriceAlertEventArgs
    Inherits EventArgs

    Private _Alert As PTPriceAlert

    Public ReadOnly Property Alert() As PTPriceAlert
        Get
            Return _Alert
        End Get
    End Property

    Public Sub New(alert As PTPriceAlert)
        _Alert = alert
    End Sub

End Class
End Namespace
