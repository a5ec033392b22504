' Reads per-account, per-symbol configuration values from the remote configuration service and
' supplies the time used to stamp those reads. Most getters first call ValidateAccount to fetch
' the account number and symbol through ByRef arguments. They then hand these to an overload that
' queries _remote.BridgeTraderLink.RemotingClient.Configuration(), keyed by the account number as
' an integer and the symbol ID as a string. String and double reads take a modification date whose
' 9/9/9999 default is replaced by GetCurrentTime. GetCurrentTime prefers a fixed time, then the
' remote server time, then the local UTC clock.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces

Namespace FxBPrices
Partial Public Class CCompanyPrices
    Implements ICompanyPrices
#Region "Variables"

#End Region
#Region "Methods"

    ''' <summary>
    ''' Both ByRef slots receive Nothing, so the account number and symbol are fetched and thrown
    ''' away; only the pass/fail result or the raised exception matters to callers of this overload.
    ''' </summary>
    Friend Function ValidateAccount(Optional ByVal bRaiseErrorIfLoggedOff As Boolean = True) As Boolean
        Return ValidateAccount(Nothing, Nothing, bRaiseErrorIfLoggedOff)
    End Function
    ''' <summary>
    ''' The checks are ordered: an empty account number stops before the symbol is read, so oSymbol
    ''' is left as passed in that case. After that, a missing symbol, remote or link each set an
    ''' error code, and the first failing check wins because they form one ElseIf chain.
    ''' </summary>
    Friend Function ValidateAccount(ByRef sAccountNumber As String, ByRef oSymbol As ISymbol, Optional ByVal bRaiseErrorIfLoggedOff As Boolean = True) As Boolean

        sAccountNumber = Me.AccountNumber

        Dim sError As String = ""
        If String.IsNullOrEmpty(sAccountNumber) Then
            sError = "Code: 4GLU1lIqnt0bCwGkGM+89w=="
        Else
            oSymbol = Me.Symbol

            If oSymbol Is Nothing Then
                sError = "Code: ar4i5h1O0MEXoouHGA=="
            ElseIf _remote Is Nothing Then
                sError = "Code: 4GLU1lIqnt0bCwGkGM+89w=="
            ElseIf _remote.BridgeTraderLink Is Nothing Then
                sError = "Code: 4GLU1lIqnt0bCwGkGM+89w=="
            End If
        End If

        If String.IsNullOrEmpty(sError) Then
            Return True
        End If

        ' With the default True a failed check throws with the code as its message; callers
        ' passing False get False instead and must handle the missing account or symbol
        ' themselves.
        If bRaiseErrorIfLoggedOff Then
            Throw New Exception(sError)
        End If

        Return False

    End Function

    ''' <summary>
    ''' Validation runs in throwing mode, so its return value can be ignored: reaching the next line
    ''' means the account number and symbol were filled in.
    ''' </summary>
    Friend Function GetConfigurationList(ByVal sModelKey As String, ByVal sConfigurationName As String, ByVal sDefaultValue As String) As ArrayList

        Dim sAccountNumber As String = Nothing
        Dim oSymbol As ISymbol = Nothing
        ValidateAccount(sAccountNumber, oSymbol)

        Return Me.GetConfigurationList(sAccountNumber, oSymbol, sModelKey, sConfigurationName, sDefaultValue)
    End Function
    Private Function GetConfigurationList(ByVal sAccountNumber As String, ByVal oSymbol As ISymbol, ByVal sModelKey As String, ByVal sConfigurationName As String, ByVal sDefaultValue As String) As ArrayList

        ' CInt requires the account number string to be numeric: "1234" becomes 1234, while a
        ' non-numeric string raises an InvalidCastException.
        Return _remote.BridgeTraderLink.RemotingClient.Configuration().GetConfigurationArrayList(CInt(sAccountNumber), oSymbol.ID.ToString(), sModelKey, sConfigurationName, sDefaultValue)

    End Function
    ''' <summary>
    ''' The 9/9/9999 default is a marker for "now"; any other date is passed through unchanged as
    ''' the modification date of the lookup.
    ''' </summary>
    Friend Function GetConfigurationString(ByVal sModelKey As String, ByVal sConfigurationName As String, ByVal sDefaultValue As String, Optional ByVal dtModification As Date = #9/9/9999#) As String

        Dim sAccountNumber As String = Nothing
        Dim oSymbol As ISymbol = Nothing
        ValidateAccount(sAccountNumber, oSymbol)

        If dtModification = #9/9/9999# Then
            dtModification = GetCurrentTime()
        End If

        Return GetConfigurationString(sAccountNumber, oSymbol, sModelKey, sConfigurationName, sDefaultValue, dtModification)
    End Function
    Private Function GetConfigurationString(ByVal sAccountNumber As String, ByVal oSymbol As ISymbol, ByVal sModelKey As String, ByVal sConfigurationName As String, ByVal sDefaultValue As String, Optional ByVal dtModification As Date = #9/9/9999#) As String

        If dtModification = #9/9/9999# Then
            dtModification = GetCurrentTime()
        End If

        Dim oConfiguration As IConfiguration = _remote.BridgeTraderLink.RemotingClient.Configuration()
        Return oConfiguration.GetConfigurationString(CInt(sAccountNumber), oSymbol.ID.ToString(), sModelKey, sConfigurationName, sDefaultValue, dtModification)
    End Function
    ''' <summary>
    ''' Unlike the string getter, the time is resolved before the account is validated, so
    ''' GetCurrentTime runs even when validation then throws.
    ''' </summary>
    Friend Function GetConfigurationDouble(ByVal sModelKey As String, ByVal sConfigurationName As String, ByVal dDefaultValue As Double, Optional ByVal dtModification As Date = #9/9/9999#) As Double

        If dtModification = #9/9/9999# Then
            dtModification = GetCurrentTime()
        End If

        Dim sAccountNumber As String = Nothing
        Dim oSymbol As ISymbol = Nothing
        ValidateAccount(sAccountNumber, oSymbol)

        Return GetConfigurationDouble(sAccountNumber, oSymbol, sModelKey, sConfigurationName, dDefaultValue, dtModification)
    End Function
    Friend Function GetConfigurationDouble(ByVal sAccountNumber As String, ByVal oSymbol As ISymbol, ByVal sModelKey As String, ByVal sConfigurationName As String, ByVal dDefaultValue As Double, Optional ByVal dtModification As Date = #9/9/9999#) As Double

        If dtModification = #9/9/9999# Then
            dtModification = GetCurrentTime()
        End If

        Dim oConfiguration As IConfiguration = _remote.BridgeTraderLink.RemotingClient.Configuration()
        Return oConfiguration.GetConfigurationDouble(CInt(sAccountNumber), oSymbol.ID.ToString(), sModelKey, sConfigurationName, dDefaultValue, dtModification)

    End Function
    ''' <summary>
    ''' This getter validates without throwing. When the account or symbol is unavailable, it
    ''' returns lDefaultValue and makes no remote call: a caller asking with default 5 while logged
    ''' off simply gets 5.
    ''' </summary>
    Friend Function GetConfigurationInt2(ByVal sModelKey As String, ByVal sConfigurationName As String, ByVal lDefaultValue As Integer) As Integer

        Dim sAccountNumber As String = Nothing
        Dim oSymbol As ISymbol = Nothing
        If Not ValidateAccount(sAccountNumber, oSymbol, False) Then Return lDefaultValue

        Return GetConfigurationInt3(sAccountNumber, oSymbol, sModelKey, sConfigurationName, lDefaultValue)
    End Function
    Friend Function GetConfigurationInt3(ByVal sAccountNumber As String, ByVal oSymbol As ISymbol, ByVal sModelKey As String, ByVal sConfigurationName As String, ByVal lDefaultValue As Integer) As Integer

        Return _remote.BridgeTraderLink.RemotingClient.Configuration().GetConfigurationInt(CInt(sAccountNumber), oSymbol.ID.ToString(), sModelKey, sConfigurationName, lDefaultValue)

    End Function
    ''' <summary>
    ''' Uses the calendar's default indexed member with the date range and the two currencies of the
    ''' current symbol; Symbol must be set, otherwise reading CCY1 fails.
    ''' </summary>
    Friend Function GetDayCache(ByVal dtDateDebut As Date, ByVal dtDateFin As Date, Optional ByVal bShowError As Boolean = True) As CFXCalendar.dteDayCache
        Dim clsPaire As ISymbol = Symbol
        Return DirectCast(Calendar, CFXCalendar)(dtDateDebut, dtDateFin, clsPaire.CCY1, clsPaire.CCY2)
    End Function
    ''' <summary>
    ''' Returns the latest entry date of the settings model for this configuration type; with no
    ''' model it returns Nothing, which for a Date is the default value 1/1/0001 at midnight.
    ''' </summary>
    Friend Function GetSettingsDate(ByVal lConfigurationType As Integer) As Date

        If Me.SettingsModels(lConfigurationType) IsNot Nothing Then
            Return DirectCast(Me.SettingsModels(lConfigurationType), CCompanySettings).GetLatestEntryDate()
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' A set _fixedTime overrides everything. Otherwise the server time is used, unless it is
    ''' earlier than 2000; such a value counts as unset and the local UTC time is returned. Any
    ''' exception, such as one from _remote being Nothing, also falls back to the local UTC time.
    ''' </summary>
    Friend Function GetCurrentTime() As Date
        Try
            If Me._fixedTime IsNot Nothing Then
                Return Me._fixedTime.GetValueOrDefault
            Else
                Dim sResult As Date = Me._remote.ServerTime
                If sResult < #1/1/2000# Then
                    Return Date.UtcNow
                Else
                    Return sResult
                End If
            End If
        Catch ex As Exception
            Return Date.UtcNow
        End Try
    End Function

#End Region
End Class

End Namespace
