Imports System.IO
Imports System.Text

''' <summary>
''' Appends timestamped lines to LogPath + Now.ToString(PathStampFormat) + LogNamePrefix + "_yyyyMMdd.log".
''' Lines are buffered until BufferBytes characters are waiting, an error is written, or the logger is disposed.
''' </summary>
Public Class GenericLogger
    Implements IDisposable

    Private ReadOnly mBuffer As New StringBuilder()
    Public Property LogPath As String = AppDomain.CurrentDomain.BaseDirectory
    Public Property PathStampFormat As String = ""
    ''' <summary>
    ''' It defaults to 0, so every entry is flushed at once unless a positive size is set.
    ''' </summary>
    Public Property BufferBytes As Integer
    Public Property LogLevel As LogLevel = LogLevel.Normal
    Public Property LogNamePrefix As String

    Public Sub New(name As String)
        LogNamePrefix = name
    End Sub

    Public ReadOnly Property LogFileName As String
        Get
            ' The stamp is appended right after LogPath with no separator, and backslashes become
            ' the platform separator; with the default empty format, the folder is simply LogPath.
            Dim dir = (LogPath & If(PathStampFormat = "", "", DateTime.Now.ToString(PathStampFormat))).Replace("\"c, Path.DirectorySeparatorChar)
            ' The date is read at each flush, so a buffer held past midnight goes into the new
            ' day's file.
            Return Path.Combine(dir, LogNamePrefix & "_" & DateTime.Now.ToString("yyyyMMdd") & ".log")
        End Get
    End Property

    Protected Sub WriteEntry(message As String, level As LogLevel, forceWrite As Boolean)
        ' With LogLevel Normal (3), Debug (4) entries are dropped and LOG_WARN (2) entries are
        ' kept; forceWrite bypasses both checks, so a forced NoLogging entry is written too.
        If Not forceWrite AndAlso (level = LogLevel.NoLogging OrElse level > LogLevel) Then Return
        Dim t = Threading.Thread.CurrentThread
        SyncLock mBuffer
            mBuffer.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")).Append(vbTab).Append(level.ToString()).Append(vbTab) _
                .Append(t.ManagedThreadId).Append(If(t.Name Is Nothing, "", ":" & t.Name)).Append(vbTab).AppendLine(message)
            ' Error-level entries (1) and forced entries are written at once. Flush takes the same
            ' lock again, which the thread already holds, so the nested SyncLock does not block.
            If forceWrite OrElse level <= LogLevel.SilentErrorsOnly OrElse mBuffer.Length >= BufferBytes Then Flush()
        End SyncLock
    End Sub

    Public Sub Flush()
        SyncLock mBuffer
            If mBuffer.Length = 0 Then Return
            Dim file = LogFileName
            ' This creates any folder a new stamp or date names, and does nothing if it already
            ' exists.
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            IO.File.AppendAllText(file, mBuffer.ToString())
            ' If the append throws, this line is not reached, so the text stays buffered for the
            ' next flush.
            mBuffer.Clear()
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose only flushes; entries written afterwards are buffered again as usual.
        Flush()
    End Sub
End Class
