' Holds currency days keyed by currency and date, loaded from a password-protected zip archive
' that contains a data contract serialized dictionary. Two stores are kept in step under one lock:
' the serialized dictionary keyed by a text key, and a per-currency index by calendar date that
' the default property reads. A reload runs from the constructor or from file system watchers. It
' replaces both stores whole and then raises DaysReloaded. Add and Remove change both stores in
' place without raising the event, which NotifyDaysUpdated raises on request.
Imports System.Runtime.Serialization

Namespace FxBPrices
Partial Public Class CFXDays
    Implements IDisposable

    ''' <summary>
    ''' Keyed by DayKey text and replaced as a whole on each successful reload, so a reference
    ''' obtained through Storage keeps pointing at the instance it got.
    ''' </summary>
    Private m_DaysCollection As CFXDaysCollection = New CFXDaysCollection
    Private Class DayIndex
        Inherits Dictionary(Of DateTime, CFXDay)

    End Class
    Private Class CurrencyDayIndex
        Inherits Dictionary(Of String, DayIndex)
    End Class

    ''' <summary>
    ''' Maps the upper-cased currency to a date index, and must hold the same CFXDay objects as
    ''' m_DaysCollection. ReloadDaysFile, Add and Remove keep the two in step.
    ''' </summary>
    Private CSB As CurrencyDayIndex = New CurrencyDayIndex

    ''' <summary>
    ''' Guards both stores and the last update time; Monitor locks are re-entrant, so Add may call
    ''' AddToCSB while already holding it.
    ''' </summary>
    Private m_DaysLock As New Object()
    ''' <summary>
    ''' Watches the incoming directory, and exists only while the last successful load did not come
    ''' from the days directory.
    ''' </summary>
    Private m_DaysWatcher1 As IO.FileSystemWatcher
    ''' <summary>
    ''' Watches the days directory, and is started after the first successful load when that
    ''' directory exists.
    ''' </summary>
    Private m_DaysWatcher2 As IO.FileSystemWatcher

    Private ReadOnly m_FXDaysFile As String = "<days file>"
    Private ReadOnly m_ResourcePassword As String = "<password>"
    Private ReadOnly m_ResourceName As String = "FxBPrices.FXDays.dat"
    Private m_IncomingDir As String = ""
    Private m_FXDaysDir As String
    ''' <summary>
    ''' UTC time of the last successful reload; Add and Remove leave it unchanged.
    ''' </summary>
    Private m_LastUpdate As DateTime

    Public Event DaysReloaded()

    Public Sub New()
        Me.New(False)
    End Sub

    Public Sub New(ByVal LoadNow As Boolean)
        Me.New(LoadNow, "")
    End Sub

    ''' <summary>
    ''' A Nothing directory is treated as empty, and a trailing separator is appended. The incoming
    ''' directory comes from the executing assembly's location: a subpath under its folder, then the
    ''' parent of that plus a further subpath. With LoadNow False nothing is read and no watcher is
    ''' started, so only Add fills the store. With True, an unreadable or empty file throws.
    ''' </summary>
    Public Sub New(ByVal LoadNow As Boolean, ByVal FXDaysDir As String)
        Dim assemblyUri As Uri
        If FXDaysDir IsNot Nothing Then
            m_FXDaysDir = FXDaysDir
        Else
            m_FXDaysDir = ""
        End If
        If Right(m_FXDaysDir, 1) <> "<separator>" Then
            m_FXDaysDir &= "<separator>"
        End If
        assemblyUri = New Uri(IO.Path.GetDirectoryName(New Uri(Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath) & "<subpath>")
        m_IncomingDir = IO.Directory.GetParent(assemblyUri.LocalPath).ToString() & "<subpath>"
        If LoadNow Then
            ReloadDaysFile(True)
        End If
    End Sub

#Region "global constants"

#End Region

#Region "properties"

    Public ReadOnly Property DateDaysLoaded() As DateTime
        Get
            Return m_LastUpdate
        End Get
    End Property
    ''' <summary>
    ''' Reads and parses the days file, and on success swaps in the new data, rebuilding rather than
    ''' merging. CreateNew True turns a failed or empty load into an exception. Watcher calls pass
    ''' False, so a bad file seen by a watcher leaves the previous data in place.
    ''' </summary>
    Private Sub ReloadDaysFile(ByVal CreateNew As Boolean)
        Dim contentDay As CFXDay
        Dim newFXDaysCollection As CFXDaysCollection = Nothing
        Dim foundInDaysDir As Boolean = False

        'First try daysfile in m_FXDaysDir
        'Second try daysfile in m_IncomingDir
        Try
            Dim daysfile As String
            Dim ZipStream As System.IO.Stream
            Dim ZipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry
            Dim ZipFile As ICSharpCode.SharpZipLib.Zip.ZipFile
            Dim fileStream As IO.FileStream
            Dim memoryStream As IO.MemoryStream
            Dim readBuffer As Byte()
            Dim fxSerialiser As DataContractSerializer
            Dim arrExtraTypes As ArrayList
            readBuffer = New [Byte](4095) {}

            ' The days directory is used only when one was given (length above one) and the file
            ' exists there. Otherwise the incoming directory is used, and a missing file there
            ' ends in the outer Catch.
            If Len(m_FXDaysDir) > 1 AndAlso IO.File.Exists(m_FXDaysDir & m_FXDaysFile) Then
                daysfile = m_FXDaysDir & m_FXDaysFile
                foundInDaysDir = True
            Else
                daysfile = m_IncomingDir & m_FXDaysFile
            End If

            fileStream = IO.File.OpenRead(daysfile)
            Try
                ZipFile = New ICSharpCode.SharpZipLib.Zip.ZipFile(fileStream)
                Try
                    ' Set before GetInputStream so that encrypted entries can be read.
                    ZipFile.Password = m_ResourcePassword
                    For Each ZipEntry In ZipFile
                        ' Only the first entry with the resource name is read; the loop stops
                        ' after it whether or not parsing worked.
                        If ZipEntry.Name = m_ResourceName Then
                            ZipStream = ZipFile.GetInputStream(ZipEntry)
                            Try
                                memoryStream = New IO.MemoryStream
                                Try
                                    ' Copied into memory through the 4096 byte buffer, then
                                    ' rewound so the serializer reads from the start.
                                    ICSharpCode.SharpZipLib.Core.StreamUtils.Copy(ZipStream, memoryStream, readBuffer)
                                    memoryStream.Position = 0

                                    arrExtraTypes = New ArrayList

                                    ' The known types list is empty, so the stream must hold a
                                    ' Days element whose items use the short names declared on
                                    ' CFXDaysCollection.
                                    fxSerialiser = New Runtime.Serialization.DataContractSerializer(GetType(CFXDaysCollection), arrExtraTypes.ToArray(GetType(System.Type)))
                                    Try
                                        newFXDaysCollection = fxSerialiser.ReadObject(memoryStream)
                                    Catch ex As Exception
                                        ' A parse failure leaves the result Nothing, which is
                                        ' handled below like a missing file.
                                        newFXDaysCollection = Nothing
                                    End Try
                                Finally
                                    If memoryStream IsNot Nothing Then memoryStream.Dispose()
                                End Try
                            Finally
                                If ZipStream IsNot Nothing Then ZipStream.Dispose()
                            End Try
                            Exit For
                        End If
                    Next
                Finally
                    If ZipFile IsNot Nothing Then ZipFile.Close()
                End Try
            Finally
                If fileStream IsNot Nothing Then fileStream.Dispose()
            End Try

        Catch ex As Exception
        End Try

        ' An empty collection counts as a failure, so a file with no entries never replaces loaded
        ' data.
        If newFXDaysCollection IsNot Nothing AndAlso newFXDaysCollection.Count <> 0 Then

            If m_DaysWatcher2 Is Nothing AndAlso Not String.IsNullOrEmpty(m_FXDaysDir) Then
                PrepareFileListner(m_DaysWatcher2, m_FXDaysDir, m_FXDaysFile)
            End If

            ' When the file came from the days directory, the incoming watcher is dropped.
            ' DisposeFileListner takes its argument by value, so the field is cleared here.
            ' Otherwise the incoming directory is watched so that a new file there triggers a
            ' reload.
            If foundInDaysDir Then
                DisposeFileListner(m_DaysWatcher1)
                m_DaysWatcher1 = Nothing
            ElseIf m_DaysWatcher1 Is Nothing Then
                PrepareFileListner(m_DaysWatcher1, m_IncomingDir, m_FXDaysFile)
            End If

            ' The swap and the index rebuild happen under one lock, so FXDay never sees the new
            ' dictionary with the old index.
            SyncLock m_DaysLock
                Me.m_DaysCollection = newFXDaysCollection
                m_LastUpdate = DateTime.UtcNow
                CSB = New CurrencyDayIndex

                For Each contentDay In m_DaysCollection.Values
                    ' Marked Stored, just as days passed to Add are.
                    contentDay.Stored = True
                    AddToCSB(contentDay)
                Next
            End SyncLock

            ' Raised after the lock is released, when both stores have already been replaced.
            RaiseEvent DaysReloaded()

        Else
            If CreateNew Then
                Throw New Exception("New days file corrupted")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Files a day under its upper-cased currency and its date with the time stripped. A later day
    ''' with the same currency and date replaces the earlier one. CSB is created here if it is
    ''' Nothing.
    ''' </summary>
    Private Sub AddToCSB(ByVal fxDay As CFXDay)
        Dim index As DayIndex
        SyncLock m_DaysLock
            If CSB Is Nothing Then CSB = New CurrencyDayIndex
            index = Nothing
            If CSB.TryGetValue(fxDay.Currency.ToUpper(), index) Then
            Else
                index = New DayIndex
                CSB.Add(fxDay.Currency.ToUpper(), index)
            End If
            index(fxDay.Day.Date) = fxDay
        End SyncLock
    End Sub

    ''' <summary>
    ''' Takes the watcher ByRef so the caller's field receives the new instance. If the directory
    ''' does not exist nothing happens and the field keeps its old value. Any previous watcher is
    ''' stopped first so handlers are not attached twice.
    ''' </summary>
    Private Sub PrepareFileListner(ByRef fsw As IO.FileSystemWatcher, ByVal dir As String, ByVal filtr As String)
        If IO.Directory.Exists(dir) Then
            While True
                DisposeFileListner(fsw)
                fsw = New IO.FileSystemWatcher
                With fsw
                    .Path = dir
                    .Filter = filtr
                    ' Changes to write time, creation time, size or security raise Changed, which
                    ' triggers a reload.
                    .NotifyFilter = IO.NotifyFilters.LastWrite Or _
                                    IO.NotifyFilters.CreationTime Or _
                                    IO.NotifyFilters.Size Or _
                                    IO.NotifyFilters.Security


                    ' Created, Changed and Renamed all reload with CreateNew False.
                    AddHandler .Created, AddressOf Me.m_DaysWatcher_CreateDays
                    AddHandler .Deleted, AddressOf Me.m_DaysWatcher_DeleteDays
                    AddHandler .Disposed, AddressOf Me.m_DaysWatcher_DisposeDays
                    AddHandler .Changed, AddressOf Me.m_DaysWatcher_RefreshDays
                    AddHandler .Error, AddressOf Me.m_DaysWatcher_ErrorHandler
                    AddHandler .Renamed, AddressOf Me.m_DaysWatcher_RenameDays
                    .EnableRaisingEvents = True
                End With
                Exit While
            End While
        End If

    End Sub

    ''' <summary>
    ''' Detaches every handler before Dispose so a released watcher cannot call back into this
    ''' object. The caller's variable is not cleared.
    ''' </summary>
    Private Sub DisposeFileListner(ByVal fsw As IO.FileSystemWatcher)
        If fsw IsNot Nothing Then
            While True
                fsw.EnableRaisingEvents = False
                RemoveHandler fsw.Changed, AddressOf Me.m_DaysWatcher_RefreshDays
                RemoveHandler fsw.Created, AddressOf Me.m_DaysWatcher_CreateDays
                RemoveHandler fsw.Deleted, AddressOf Me.m_DaysWatcher_DeleteDays
                RemoveHandler fsw.Disposed, AddressOf Me.m_DaysWatcher_DisposeDays
                RemoveHandler fsw.Error, AddressOf Me.m_DaysWatcher_ErrorHandler
                RemoveHandler fsw.Renamed, AddressOf Me.m_DaysWatcher_RenameDays
                fsw.Dispose()
                Exit While
            End While
        End If
    End Sub

    Public Property Version() As Version
        Get
            Dim key As String
            Dim DayVersionInfo As CFXDay
            ' The version is read from the entry with currency Config on the first day of 1900,
            ' held in its holiday name. Text that Version cannot parse throws.
            key = DayKey(New Date(1900, 1, 1), "Config")

            Dim ret As Version
            SyncLock m_DaysLock
                While True
                    ret = New Version("0.0")
                    DayVersionInfo = Nothing
                    If m_DaysCollection.TryGetValue(key, DayVersionInfo) Then
                        ret = New Version(DayVersionInfo.HolidayName)
                    End If
                    Exit While
                End While
            End SyncLock
            Return ret
        End Get
        Set(value As Version)
            Dim configVersion As CFXDay
            ' Stored like any other day, so the Config entry also appears in Storage and in the
            ' FXDay index.
            configVersion = New CFXDay(#1/1/1900#, "Config", value.ToString, False)
            Me.Add(configVersion)
        End Set
    End Property

    ''' <summary>
    ''' Returns the live dictionary, and the lock covers only the read of the field. Later Add or
    ''' Remove calls show through the returned object, while a reload swaps in a different instance.
    ''' </summary>
    Public ReadOnly Property Storage() As CFXDaysCollection
        Get
            SyncLock m_DaysLock
                Storage = m_DaysCollection
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Looks up by upper-cased currency and the date part of queryDate, so any time of day matches.
    ''' When no day is stored, a new CFXDay with an empty holiday name is built and returned without
    ''' being added to either store.
    ''' </summary>
    Default Public ReadOnly Property FXDay(ByVal queryDate As DateTime, ByVal Currency As String) As CFXDay
        Get
            SyncLock m_DaysLock
                Dim result As CFXDay = Nothing
                Dim index As DayIndex
                While True
                    index = Nothing
                    If CSB.TryGetValue(Currency.ToUpper(), index) Then
                        Dim found As Boolean
                        found = index.TryGetValue(queryDate.Date, result)
                        If found Then
                            Exit While
                        End If
                    End If

                    result = New CFXDay(queryDate, Currency, "", False)
                    Exit While
                End While
                FXDay = result
            End SyncLock
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Add and Remove do not raise DaysReloaded, so callers use this to announce their changes.
    ''' </summary>
    Public Sub NotifyDaysUpdated()
        RaiseEvent DaysReloaded()
    End Sub

    ''' <summary>
    ''' Builds a new CFXDay from newDay, marks it Stored and files it in both stores, replacing any
    ''' day with the same currency and date.
    ''' </summary>
    Public Sub Add(ByVal newDay As CFXDay)
        SyncLock m_DaysLock
            Dim nd As New CFXDay(newDay)
            nd.Stored = True
            m_DaysCollection(DayKey(newDay.Day, newDay.Currency)) = nd
            AddToCSB(nd)
        End SyncLock

    End Sub

    ''' <summary>
    ''' Removes the day from both stores; a day that is not present is ignored.
    ''' </summary>
    Public Sub Remove(ByVal Day As DateTime, ByVal Currency As String)
        Dim index As DayIndex
        SyncLock m_DaysLock
            m_DaysCollection.Remove(DayKey(Day, Currency))
            index = Nothing
            If CSB.TryGetValue(Currency.ToUpper(), index) Then
                If index.ContainsKey(Day.Date) Then index.Remove(Day.Date)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Gives the upper-cased currency followed by the year and two-digit month and day. For
    ''' example, currency Config on 1 January 1900 gives CONFIG19000101, so lookups ignore the case
    ''' of the currency.
    ''' </summary>
    Private Function DayKey(ByVal keyDate As DateTime, ByVal keyCurrency As String) As String
        Return keyCurrency.ToUpper & CStr(keyDate.Year) & keyDate.Month.ToString("00") & keyDate.Day.ToString("00")
    End Function

    Private Sub m_DaysWatcher_RefreshDays(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        ReloadDaysFile(False)
    End Sub

    Private Sub m_DaysWatcher_CreateDays(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        ReloadDaysFile(False)
    End Sub

    Private Sub m_DaysWatcher_DeleteDays(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)

    End Sub

    Private Sub m_DaysWatcher_DisposeDays(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub m_DaysWatcher_ErrorHandler(ByVal sender As Object, ByVal e As System.IO.ErrorEventArgs)

    End Sub

    Private Sub m_DaysWatcher_RenameDays(ByVal sender As Object, ByVal e As System.IO.RenamedEventArgs)
        ReloadDaysFile(False)
    End Sub

    ''' <summary>
    ''' Stops and releases both watchers once; disposedValue makes later calls do nothing. The
    ''' loaded days stay in memory.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
            DisposeFileListner(Me.m_DaysWatcher1)
            DisposeFileListner(Me.m_DaysWatcher2)
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean = False   ' To detect redundant calls
    ''' <summary>
    ''' Public entry point that runs the shared cleanup with disposing True.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
End Namespace
