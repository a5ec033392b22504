Namespace My.Resources

    ''' <summary>
    ''' The project's string resources (My Project\Resources.resx), as the resource designer
    ''' would generate them.
    ''' </summary>
    Friend Module Resources

        Private s_resourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If s_resourceManager Is Nothing Then
                    s_resourceManager = New Global.System.Resources.ResourceManager("System.Resources", GetType(Resources).Assembly)
                End If
                Return s_resourceManager
            End Get
        End Property

        Friend ReadOnly Property Str_Exceptionthrownbybridgetrader As String
            Get
                Return ResourceManager.GetString("Str_Exceptionthrownbybridgetrader")
            End Get
        End Property

        Friend ReadOnly Property Str_TimeoutonRemoteCall As String
            Get
                Return ResourceManager.GetString("Str_TimeoutonRemoteCall")
            End Get
        End Property

        Friend ReadOnly Property Str_NoPriceProvidedbythePriceProviderfortheCurrencyPair As String
            Get
                Return ResourceManager.GetString("Str_NoPriceProvidedbythePriceProviderfortheCurrencyPair")
            End Get
        End Property
    End Module
End Namespace
