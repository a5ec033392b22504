' Adds Dictionary extensions that read, replace and clear entries under a lock on the dictionary's
' ICollection.SyncRoot, and that dispose IDisposable values when replacing or clearing them.
Namespace FxBPrices
Public Module CollectionExtensions
  <System.Runtime.CompilerServices.Extension()> Public Function GetValueThreaded(Of TKey, TValue)(dictObj As Dictionary(Of TKey, TValue), key As TKey, defaultValue As TValue) As TValue
    If dictObj IsNot Nothing Then
      SyncLock DirectCast(dictObj, ICollection).SyncRoot
        Dim value As TValue = Nothing
        If dictObj.TryGetValue(key, value) Then
          Return value
        Else
          Return defaultValue
        End If
      End SyncLock
    Else
      ' A Nothing dictionary yields TValue's default, not defaultValue.
      Return Nothing
    End If
  End Function
  <System.Runtime.CompilerServices.Extension()> Public Sub SetValueThreaded(Of TKey, TValue)(dictObj As Dictionary(Of TKey, TValue), key As TKey, Value As TValue)
    If dictObj IsNot Nothing Then
      SyncLock DirectCast(dictObj, ICollection).SyncRoot
        ' Re-entering the same lock is allowed on one thread. Replacing A with B disposes A, while
        ' storing A over A does not.
        Dim d As IDisposable = TryCast(GetValueThreaded(dictObj, key, Nothing), IDisposable)
        If d IsNot Nothing AndAlso Not Object.ReferenceEquals(d, Value) Then
          d.Dispose()
        End If
        d = Nothing
        dictObj(key) = Value
      End SyncLock
    End If
  End Sub

  <System.Runtime.CompilerServices.Extension()> Public Sub ClearThreaded(Of TKey, TValue)(dictObj As Dictionary(Of TKey, TValue))
    If dictObj IsNot Nothing Then
      SyncLock DirectCast(dictObj, ICollection).SyncRoot
        ' Tests the declared TValue, so a Dictionary(Of String, Object) holding disposables is
        ' cleared without disposing them.
        If GetType(IDisposable).IsAssignableFrom(GetType(TValue)) Then
          For Each v In dictObj.Values
            Dim d As IDisposable = v
            d?.Dispose()
            d = Nothing
          Next
        End If
        dictObj.Clear()
      End SyncLock
    End If
  End Sub
End Module
End Namespace
