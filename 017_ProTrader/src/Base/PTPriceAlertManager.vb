' Keeps the active price alerts and checks them against every price update the application raises,
' raising TargetReached for each alert that is not yet shown and whose value was hit. All access
' to the list goes through Lock and Unlock, a timed enter of up to 2000 ms; if the lock cannot be
' taken, the operation is skipped and only a debug message is logged. Dispose clears mRunning
' first, which stops further checks, then empties the list and unhooks the price handler.
Namespace Base
Public Class PTPriceAlertManager
    Implements IDisposable
    Private mAlerts As New ArrayList
    Private mApplication As PTApplication
    Private mMonitorLock As New Object
    Private mMonitorLock_TIMEOUT As Integer = 2000
    Private mRunning As Boolean = True

    Public Sub New(ByRef app As PTApplication)
        mApplication = app
        AddHandler mApplication.OnApplicationUpdatePrice, AddressOf Application_OnUpdatePrice
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Try
            mRunning = False
            If (Lock()) Then
                mAlerts.Clear()
                Unlock()
            End If
            RemoveHandler mApplication.OnApplicationUpdatePrice, AddressOf Application_OnUpdatePrice
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Update(ByVal alerts As ArrayList)
        If (Lock()) Then
            ' Replaces the contents rather than the list object; passing Nothing leaves no alerts.
            mAlerts.Clear()
            If (alerts IsNot Nothing) Then
                Dim _alert As PTPriceAlert
                For Each _alert In alerts
                    mAlerts.Add(_alert)
                Next _alert
            End If
            Unlock()
        End If
    End Sub

    Public Sub RemoveAlert(ByVal alert As PTPriceAlert)
        If (Lock()) Then
            mAlerts.Remove(alert)
            Unlock()
        End If
    End Sub

    Private Sub Application_OnUpdatePrice(ByRef companyPrice As FxBPricesInterfaces.ICompanyPrices)
        Try
            If (Not mRunning) Then Return
            If (Not Lock()) Then Return
            Dim _alert As PTPriceAlert
            ' The loop runs over a copy, so changes to mAlerts during the loop cannot break the
            ' enumeration. Each alert has its own Try, so one failing check does not stop the
            ' rest, and the loop reaches Unlock.
            For Each _alert In New ArrayList(mAlerts)
                Try
                    ' Checked again for each alert, so a Dispose during the loop stops further
                    ' events.
                    If (mRunning) Then
                        ' Alerts with popupShown set are skipped; nothing in this class sets that
                        ' flag.
                        If (Not _alert.popupShown AndAlso _alert.ValueWasHit(companyPrice)) Then
                            OnTargetReached(New PTPriceAlertEventArgs(_alert))
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next _alert
            Unlock()
        Catch ex As Exception
        End Try
    End Sub

    Public Event TargetReached As EventHandler(Of PTPriceAlertEventArgs)

    Protected Overridable Sub OnTargetReached(ByVal e As PTPriceAlertEventArgs)
        RaiseEvent TargetReached(Me, e)
    End Sub

    Private Function Lock() As Boolean
        If (PTLockHelper.TryEnter("PTPriceAlertManager1", mMonitorLock, mMonitorLock_TIMEOUT)) Then
            Return True
        Else
            Models.Application.ApplicationModel.AppMsgBox.DebugMsg(Nothing, "Error: PTPriceAlertManager.Lock failed, " & Threading.Thread.CurrentThread.Name)
            Return False
        End If
    End Function

    Private Sub Unlock()
        PTLockHelper.Release("PTPriceAlertManager2", mMonitorLock)
    End Sub
End Class
End Namespace
