' Declares the helper types that CBridgeTrader's other parts rely on, plus CLocale, a COM-visible
' locale holder. RequestState holds an HTTP request together with its response stream, read
' buffer, UTF-8 decoder, text builder, completion flag, caught exception and status code.
' OptionQuoteKey groups the five fields that identify an option quote.
#Region "Imports"

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Web

Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary

Imports BridgeTraderInterfaces
Imports ElsymLogger

Imports FxBPricesInterfaces

#End Region

Partial Public Class CBridgeTrader

	Implements BridgeTraderInterfaces.IBridgeTrader
	Implements IBTConnector

	Private Class RequestState

		Public RequestData As System.Text.StringBuilder = New System.Text.StringBuilder("")
		''' <summary>
		''' VB array bounds are inclusive, so 1024 gives a 1025-byte buffer.
		''' </summary>
		Public BufferRead As Byte() = New [Byte](1024) {}
		Public Request As System.Net.HttpWebRequest
		Public ResponseStream As System.IO.Stream
		Public IsComplete As Boolean = False
		Public RequestException As System.Exception = Nothing
		''' <summary>
		''' A Decoder carries partial multibyte UTF-8 sequences between calls, so a character split
		''' across two buffer reads still decodes correctly.
		''' </summary>
		Public StreamDecode As System.Text.Decoder = System.Text.Encoding.UTF8.GetDecoder()
		Public StatusCode As System.Net.HttpStatusCode

	End Class

	''' <summary>
	''' As a structure, two keys with equal field values compare equal under default value equality.
	''' </summary>
	Private Structure OptionQuoteKey
		Public AccountNumber As String
		Public Symbol As String
		Public ExpirationDate As DateTime
		Public IsPut As Boolean
		Public Strike As Double
	End Structure

	Private Event QuoteRequestStatus As BridgeTraderInterfaces.QuoteRequestStatusEventHandler Implements BridgeTraderInterfaces.IBridgeTrader.QuoteRequestStatus

	Private Delegate Sub ExecuteOrdersHandler(ByVal Orders As BridgeTraderInterfaces.IOrders)

End Class

#Region " Locale "

<System.Runtime.InteropServices.ProgId("BTLNET.CLocale")> Public Class CLocale

    Implements BridgeTraderInterfaces.IBridgeTraderLocale

    Private mCountry As String
    Private mLanguage As String

    ''' <summary>
    ''' Private, but reachable by callers through the IBridgeTraderLocale interface.
    ''' </summary>
    Private Property Country() As String Implements BridgeTraderInterfaces.IBridgeTraderLocale.Country
        Get
            Return mCountry
        End Get
        Set(ByVal Value As String)
            mCountry = Value
        End Set
    End Property

    Private Property Language() As String Implements BridgeTraderInterfaces.IBridgeTraderLocale.Language
        Get
            Return mLanguage
        End Get
        Set(ByVal Value As String)
            mLanguage = Value
        End Set
    End Property


End Class

#End Region
