' Exposes the TLS 1.1 and 1.2 SecurityProtocolType values as named constants.
Namespace Net
    Public Module SecurityProtocolTypeExtensions
        Public Const Tls11 As SecurityProtocolType = SecurityProtocolType.Tls11
        Public Const Tls12 As SecurityProtocolType = SecurityProtocolType.Tls12
    End Module
End Namespace
