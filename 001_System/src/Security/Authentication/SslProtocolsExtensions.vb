' Exposes the TLS 1.1 and 1.2 SslProtocols values as named constants.
Namespace Security.Authentication
    Public Module SslProtocolsExtensions
        Public Const Tls11 As SslProtocols = SslProtocols.Tls11
        Public Const Tls12 As SslProtocols = SslProtocols.Tls12
    End Module
End Namespace
