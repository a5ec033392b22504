' Keeps reference counts on symbol short names and works out which symbols still need a subscribe
' or an unsubscribe. AddReference and RemoveReference change the counts; PopSymbolToSubscribe
' hands out, one at a time, symbols not yet marked registered and marks them. When a registered
' symbol's count falls to zero it moves to a removal queue that PopSymbolToUnSubscribe drains in
' the order it was filled. The symbol methods take mRequestMonitorLock with a 500 ms wait; if the
' lock is not obtained, they change nothing and the Pop methods return an empty string.
Imports Models

Namespace Base

    Public Class PTSymbolReferences
        ''' <summary>
        ''' Live PTSymbol entries, at most one per short name, in the order they were first added.
        ''' </summary>
        Private mSymbols As New ArrayList
        ''' <summary>
        ''' Symbols that were registered and then lost their last reference, waiting to be
        ''' unsubscribed.
        ''' </summary>
        Private mRemovedSymbols As New ArrayList
        Private mRequestMonitorLock As New Object

        Private Class PTSymbol
            Public shortName As String
            Public refCount As Long
            Public registered As Boolean

            ''' <summary>
            ''' A new entry starts with one reference and not registered, so it is the next
            ''' candidate for PopSymbolToSubscribe.
            ''' </summary>
            Public Sub New(ByVal shortName As String)
                MyBase.New()
                Me.shortName = shortName
                refCount = 1
                registered = False
            End Sub

            ''' <summary>
            ''' Produces text such as "X, 2, subscribed" for the short name X with two references.
            ''' </summary>
            Public Function ToDisplay() As String
                Dim str As String
                str = shortName & ", " & refCount
                If (registered = False) Then
                    str = str & ", not subscribed"
                Else
                    str = str & ", subscribed"
                End If
                Return str
            End Function
        End Class

        ''' <summary>
        ''' Counts live symbols not yet handed out by PopSymbolToSubscribe.
        ''' </summary>
        Public ReadOnly Property symbolsToSubscribed() As Integer
            Get
                Dim symbol As PTSymbol
                Dim count As Integer
                count = 0
                Lock()
                For Each symbol In mSymbols
                    If Not symbol.registered Then
                        count += 1
                    End If
                Next
                Unlock()
                Return count
            End Get
        End Property

        Public ReadOnly Property symbolsToUnSubscribed() As Integer
            Get
                Lock()
                Dim count As Integer = mRemovedSymbols.Count
                Unlock()
                Return count
            End Get
        End Property

        ''' <summary>
        ''' A known name only gains a reference; an unknown one is appended with a count of 1, so
        ''' adding "X" twice leaves one entry with refCount 2. Exit Sub inside the Try still runs
        ''' Finally, so the lock is released.
        ''' </summary>
        Public Sub AddReference(ByVal shortName As String)
            Dim symbol As PTSymbol
            If Not Lock() Then Exit Sub
            Try
                For Each symbol In mSymbols
                    If (symbol.shortName = shortName) Then
                        symbol.refCount += 1
                        Exit Sub
                    End If
                Next

                symbol = New PTSymbol(shortName)
                mSymbols.Add(symbol)
            Finally
                Unlock()
            End Try
        End Sub

        ''' <summary>
        ''' Unknown names are ignored. When the count reaches zero the entry is dropped, and only a
        ''' registered one is queued for unsubscribe, because an unregistered one was never handed
        ''' out. For example, add X twice, pop it, then remove it twice: the second removal queues
        ''' X. The Exit Sub right after the list is changed stops the For Each from moving on over
        ''' the modified list.
        ''' </summary>
        Public Sub RemoveReference(ByVal shortName As String)
            Dim symbol As PTSymbol
            If Not Lock() Then Exit Sub
            Try
                For Each symbol In mSymbols
                    If symbol.shortName = shortName Then
                        symbol.refCount -= 1
                        If (symbol.refCount <= 0) Then
                            If symbol.registered Then
                                mRemovedSymbols.Add(symbol)
                            End If
                            mSymbols.Remove(symbol)
                        End If
                        Exit Sub
                    End If
                Next
            Finally
                Unlock()
            End Try
        End Sub


        ''' <summary>
        ''' Waits up to 500 ms by default and logs a debug message when the lock is not obtained.
        ''' </summary>
        Protected Function Lock(Optional ByVal timeOutInMilliseconds As Integer = 500) As Boolean
            If PTLockHelper.TryEnter("PTSymbolReferences1", mRequestMonitorLock, timeOutInMilliseconds) Then
                Return True
            Else
                Models.Application.ApplicationModel.AppMsgBox.DebugMsg(Nothing, "PTSymbols.Lock failed")
                Return False
            End If
        End Function

        ''' <summary>
        ''' Releases the same lock object that Lock takes; only the location label passed to
        ''' PTLockHelper differs.
        ''' </summary>
        Protected Sub Unlock()
            PTLockHelper.Release("PTSymbolReferences2", mRequestMonitorLock)
        End Sub

        ''' <summary>
        ''' Marks the first unregistered symbol as registered before returning its name, so the
        ''' caller is expected to subscribe it. Returns an empty string when there is none or when
        ''' the lock fails.
        ''' </summary>
        Public Function PopSymbolToSubscribe() As String
            Dim ret As String = ""
            Dim symbol As PTSymbol
            If Not Lock() Then Return ret
            For Each symbol In mSymbols
                If Not symbol.registered Then
                    symbol.registered = True
                    ret = symbol.shortName
                    Exit For
                End If
            Next
            Unlock()

            Return ret
        End Function

        ''' <summary>
        ''' Removes and returns the oldest queued name, since names are appended at the end and
        ''' taken from the front; Exit For right after Remove stops the enumeration over the changed
        ''' list.
        ''' </summary>
        Public Function PopSymbolToUnSubscribe() As String
            Dim ret As String = ""
            Dim symbol As PTSymbol
            If Not Lock() Then Return ret
            For Each symbol In mRemovedSymbols
                ret = symbol.shortName
                mRemovedSymbols.Remove(symbol)
                Exit For
            Next
            Unlock()

            Return ret
        End Function

        ''' <summary>
        ''' Drops all live symbols and queued removals without queuing any unsubscribes for symbols
        ''' that were registered.
        ''' </summary>
        Public Sub Reset()
            If Not Lock() Then Exit Sub
            Try
                mSymbols.Clear()
                mRemovedSymbols.Clear()
            Finally
                Unlock()
            End Try
        End Sub

        Public Sub DebugWrite()

            Dim symbol As PTSymbol
            For Each symbol In mSymbols
            Next

            For Each symbol In mRemovedSymbols
            Next

        End Sub
    End Class
End Namespace
