Imports System.Text

''' <summary>
''' Each Mark(tag) ends the span opened by the previous mark and opens a span named tag; AllTagStats
''' sums the closed spans per tag, in the order the tags first appeared.
''' </summary>
Public Class Benchmarker
    ''' <summary>
    ''' Started at construction; every time recorded here is in milliseconds since then.
    ''' </summary>
    Private ReadOnly mWatch As Stopwatch = Stopwatch.StartNew()
    ''' <summary>
    ''' Each array holds the count, total ms, minimum and maximum for one tag; mOrder keeps the
    ''' order in which the tags first appeared.
    ''' </summary>
    Private ReadOnly mStats As New Dictionary(Of String, Double())
    Private ReadOnly mOrder As New List(Of String)
    Private mLastTag As String
    Private mLastMs As Double

    Public Sub Mark(tag As String)
        SyncLock mStats
            Dim now = mWatch.Elapsed.TotalMilliseconds
            If mLastTag IsNot Nothing Then
                Dim span = now - mLastMs
                Dim s As Double() = Nothing
                If Not mStats.TryGetValue(mLastTag, s) Then
                    ' The minimum starts at Double.MaxValue so the first span always replaces it.
                    s = {0, 0, Double.MaxValue, 0}
                    mStats.Add(mLastTag, s)
                    mOrder.Add(mLastTag)
                End If
                ' For example, Mark("a") at 0, Mark("b") at 5 and Mark("a") at 8 give a: 1 span of
                ' 5 ms and b: 1 span of 3 ms.
                s(0) += 1 : s(1) += span : s(2) = Math.Min(s(2), span) : s(3) = Math.Max(s(3), span)
            End If
            ' The newest span stays open until the next Mark, so AllTagStats never counts it.
            mLastTag = tag
            mLastMs = now
        End SyncLock
    End Sub

    Public Function AllTagStats(Optional extraStatistics As Boolean = False) As String
        Dim sb As New StringBuilder()
        SyncLock mStats
            For Each tag In mOrder
                Dim s = mStats(tag)
                If sb.Length > 0 Then sb.Append("; ")
                sb.AppendFormat("{0}: {1} x {2:0.###} ms", tag, s(0), s(1))
                ' Each listed tag has a count of at least 1, so the average never divides by zero.
                If extraStatistics Then sb.AppendFormat(" (avg {0:0.###}, min {1:0.###}, max {2:0.###})", s(1) / s(0), s(2), s(3))
            Next
        End SyncLock
        Return sb.ToString()
    End Function

    Public Sub Clear()
        SyncLock mStats
            mStats.Clear()
            mOrder.Clear()
            ' mLastMs is left as it is, but with no last tag the next Mark only opens a span.
            mLastTag = Nothing
        End SyncLock
    End Sub
End Class
