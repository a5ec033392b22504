' Caches account objects by account number and hands them out through IBTAccounts, creating each
' one on its first request. For an unknown number, every cached account is asked whether it owns
' that number; if one does, the new account is built with that account as its parent, otherwise it
' is built against the shared IBridgeTrader. Both lookup methods hold the dictionary's
' ICollection.SyncRoot lock while they read or add entries.
Imports System.Collections.Generic
Imports BridgeTraderInterfaces


Public Class CBTAccounts
    Implements IBTAccounts

    Private mAccounts As Dictionary(Of String, CBTAccount)
    Private mBridgeTrader As IBridgeTrader

    Public Sub New(ByRef s As IBridgeTrader)
        mAccounts = New Dictionary(Of String, CBTAccount)
        mBridgeTrader = s
    End Sub

    Private Function GetAccount(ByVal accountNumber As String) As IBTAccount Implements IBTAccounts.GetAccount
        If IsNullOrWhiteSpace(accountNumber) Then
            Throw New Exception("Invalid account number.")
        End If

        Dim ret As CBTAccount = Nothing

        SyncLock DirectCast(mAccounts, ICollection).SyncRoot
            If False = mAccounts.TryGetValue(accountNumber, ret) Then
                For Each account As CBTAccount In mAccounts.Values
                    ' The loop has no Exit For, so when several cached accounts claim the number,
                    ' the last one enumerated becomes the parent.
                    If account.IsOwnAccount(accountNumber) Then
                        ret = New CBTAccount(accountNumber, CType(account, IBTAccount))
                    End If
                Next
                'this account doesn't exist.
                If ret Is Nothing Then
                    ret = New CBTAccount(accountNumber, mBridgeTrader)
                End If
                Me.mAccounts(accountNumber) = ret
            End If
        End SyncLock

        Return ret
    End Function

    Private Sub Dispose() Implements IDisposable.Dispose
        Dim rAcnt As IBTAccount

        ' Each account is disposed inside its own Try, so one failing Dispose does not stop the
        ' others.
        For Each rAcnt In Me.mAccounts.Values
            Try
                DirectCast(rAcnt, IDisposable).Dispose()
            Catch ex As Exception

            End Try
        Next
        Me.mAccounts.Clear()
        Me.mBridgeTrader = Nothing
    End Sub

    Public Function GetOpenPosition(ByVal orderNumber As String) As IBTOpenPosition
        Dim ret As IBTOpenPosition = Nothing
        SyncLock DirectCast(mAccounts, ICollection).SyncRoot
        For Each acc As IBTAccount In Me.mAccounts.Values
            ' orderNumber must parse as a Long or Long.Parse throws; the first account in
            ' dictionary order that reports a position is the one returned.
            If acc.OpenPosition(Long.Parse(orderNumber)) IsNot Nothing Then
                ret = acc.OpenPosition(Long.Parse(orderNumber))
                Exit For
            End If
        Next
        End SyncLock
        Return ret
    End Function

End Class
