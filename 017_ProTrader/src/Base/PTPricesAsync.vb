Namespace Base
    ''' <summary>Fetches the company prices of some symbols on a pool thread and hands them to a callback.</summary>
    Public Class PTPricesAsync
        Public Delegate Sub PricesLoadedDelegate(ByVal prices As List(Of ICompanyPrices))

        Private ReadOnly mRemote As IFxBPricesRemote2
        Private ReadOnly mSymbols As List(Of String)
        Private ReadOnly mCallback As PricesLoadedDelegate

        Public Sub New(ByVal remote As IFxBPricesRemote2, ByVal symbols As List(Of String), ByVal callback As PricesLoadedDelegate)
            mRemote = remote
            mSymbols = symbols
            mCallback = callback
        End Sub

        Public Sub Start()
            ' Each call queues another load; the callback then runs on a pool thread, so callers
            ' that touch a UI must marshal back to it.
            Threading.ThreadPool.QueueUserWorkItem(AddressOf Load)
        End Sub

        Private Sub Load(ByVal state As Object)
            Dim prices As New List(Of ICompanyPrices)
            Try
                For Each symbol As String In mSymbols
                    ' Symbols that give Nothing are left out, so the list can be shorter than
                    ' mSymbols.
                    Dim p As ICompanyPrices = mRemote.CompanyPrices(symbol)
                    If p IsNot Nothing Then prices.Add(p)
                Next
            Catch ex As Exception
                Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "PTPricesAsync")
            End Try
            mCallback(prices)
        End Sub
    End Class
End Namespace
