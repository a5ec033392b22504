Imports System.Collections.Concurrent
Imports System.Threading

''' <summary>
''' Runs work items in the background. Items queued with inOrder True run one after another, in the order
''' queued, on this scheduler's own worker thread; the others go to the .NET thread pool.
''' Dispose stops the worker after its current item; items still waiting are dropped.
''' </summary>
Public Class FxBThreadPoolScheduler
    Implements IDisposable

    Private ReadOnly mQueue As New BlockingCollection(Of KeyValuePair(Of WaitCallback, Object))
    Private ReadOnly mStop As New CancellationTokenSource()
    Private ReadOnly mWorker As Thread

    Public Sub New(name As String, description As String, stats As ElsymLogger.StatFactory)
        mWorker = New Thread(AddressOf Work) With {.IsBackground = True, .Name = name & ": " & description}
        mWorker.Start()
    End Sub

    Public Function QueueUserWorkItem(callBack As WaitCallback, state As Object, inOrder As Boolean) As Boolean
        If mStop.IsCancellationRequested Then Return False
        If Not inOrder Then Return ThreadPool.QueueUserWorkItem(callBack, state)
        mQueue.Add(New KeyValuePair(Of WaitCallback, Object)(callBack, state))
        Return True
    End Function

    Private Sub Work()
        Try
            For Each item In mQueue.GetConsumingEnumerable(mStop.Token)
                Try
                    item.Key.Invoke(item.Value)
                Catch ex As Exception
                    Trace.WriteLine(mWorker.Name & ": " & ex.ToString())
                End Try
            Next
        Catch ex As OperationCanceledException
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mStop.Cancel()
    End Sub
End Class
