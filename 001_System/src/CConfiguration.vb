Imports BridgeTraderInterfaces

''' <summary>
''' The server's configuration values, as BTRemotingClient reads them from the BridgeTrader
''' service. A value is found by category and tag; a row for the account and symbol wins over a
''' row for the account alone, which wins over one for the symbol alone, then over a row for all.
''' </summary>
Public Class CConfiguration
    Implements IConfiguration

    ''' <summary>
    ''' One configuration row as the constructor stores it. Account, symbol, category and tag are
    ''' never Nothing, but value can be.
    ''' </summary>
    Public Class CConfigurationRow
        Public account As String
        Public symbol As String
        Public category As String
        Public tag As String
        Public value As String
        Public ReadOnly Property personNumber As Integer
            Get
                ' Val reads only the leading numeric part of account, so an empty account, which
                ' marks a row for all accounts, gives 0.
                Return CInt(Val(account))
            End Get
        End Property
        Public ReadOnly Property symbolName As String
            Get
                Return symbol
            End Get
        End Property
        Public ReadOnly Property displayConfigValue As String
            Get
                Return value
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Rows are added only by the constructor, so lookups see a fixed set.
    ''' </summary>
    Private ReadOnly m_rows As New List(Of CConfigurationRow)

    ''' <summary>
    ''' Null keys become empty strings because Find treats an empty account or symbol as a wildcard.
    ''' If rows is Nothing, the list stays empty and every getter returns its default.
    ''' </summary>
    Friend Sub New(ByVal rows As IEnumerable(Of FxBRemotingClient.ConfigurationRow))
        If rows Is Nothing Then Return
        For Each r In rows
            m_rows.Add(New CConfigurationRow With {.account = If(r.Account, ""), .symbol = If(r.Symbol, ""), .category = If(r.Category, ""), .tag = If(r.Tag, ""), .value = r.Value})
        Next
    End Sub

    ''' <summary>
    ''' The rows of one classification: those whose symbol, category or tag is the given tag.
    ''' </summary>
    Friend Function GetRows(ByVal tag As String) As List(Of CConfigurationRow)
        ' These comparisons are case-sensitive, unlike Find. A row matching in more than one field
        ' is still listed once.
        Return m_rows.Where(Function(r) r.symbol = tag OrElse r.category = tag OrElse r.tag = tag).ToList()
    End Function

    ''' <summary>
    ''' Category and tag match ignoring case, while account and symbol must match exactly or be
    ''' empty. Each row is scored 2 for a set account plus 1 for a set symbol: an account-and-symbol
    ''' row scores 3, account only 2, symbol only 1, a row for all 0. OrderByDescending is stable,
    ''' so among equal scores the earliest row wins. The result is Nothing when no row matches.
    ''' </summary>
    Private Function Find(ByVal accountNumber As Integer, ByVal symbol As String, ByVal category As String, ByVal tag As String) As CConfigurationRow
        ' The account is compared as text, so a stored "007" never matches account 7.
        Dim account As String = CStr(accountNumber)
        Return m_rows.Where(Function(r) String.Equals(r.category, category, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(r.tag, tag, StringComparison.OrdinalIgnoreCase) AndAlso
                                     (r.account.Length = 0 OrElse r.account = account) AndAlso (r.symbol.Length = 0 OrElse r.symbol = symbol)) _
                     .OrderByDescending(Function(r) If(r.account.Length > 0, 2, 0) + If(r.symbol.Length > 0, 1, 0)).FirstOrDefault()
    End Function

    Public Function GetConfigurationString(ByVal accountNumber As Integer, ByVal symbol As String, ByVal category As String, ByVal tag As String, ByVal defaultValue As String, Optional ByVal modificationDate As Date = Nothing) As String Implements IConfiguration.GetConfigurationString
        Dim r = Find(accountNumber, symbol, category, tag)
        ' A row whose value is Nothing counts as missing, but an empty string is returned as
        ' found.
        Return If(r Is Nothing OrElse r.value Is Nothing, defaultValue, r.value)
    End Function

    Public Function GetConfigurationInt(ByVal accountNumber As Integer, ByVal symbol As String, ByVal category As String, ByVal tag As String, ByVal defaultValue As Integer) As Integer Implements IConfiguration.GetConfigurationInt
        ' Nothing is passed as the inner default, so a missing row reaches ParseInteger as Nothing
        ' together with defaultValue.
        Return ParseInteger(GetConfigurationString(accountNumber, symbol, category, tag, Nothing), defaultValue)
    End Function

    Public Function GetConfigurationDouble(ByVal accountNumber As Integer, ByVal symbol As String, ByVal category As String, ByVal tag As String, ByVal defaultValue As Double, Optional ByVal modificationDate As Date = Nothing) As Double Implements IConfiguration.GetConfigurationDouble
        Return ParseDouble(GetConfigurationString(accountNumber, symbol, category, tag, Nothing), defaultValue)
    End Function

    Public Function GetConfigurationArrayList(ByVal accountNumber As Integer, ByVal symbol As String, ByVal category As String, ByVal tag As String, ByVal defaultValue As String) As ArrayList Implements IConfiguration.GetConfigurationArrayList
        Dim s As String = GetConfigurationString(accountNumber, symbol, category, tag, defaultValue)
        ' The string, or the default when no row is found, is split on commas and each part
        ' trimmed. For example, "a, b ,,c" gives four items, the third being empty. Nothing or an
        ' empty string gives an empty list.
        Return New ArrayList(If(String.IsNullOrEmpty(s), New String() {}, s.Split(","c).Select(Function(x) x.Trim()).ToArray()))
    End Function

    Public Function GetConfigurationDisplay(ByVal accountNumber As Integer, ByVal symbol As String, ByVal category As String, ByVal tag As String, ByVal defaultValue As String) As String Implements IConfiguration.GetConfigurationDisplay
        Return GetConfigurationString(accountNumber, symbol, category, tag, defaultValue)
    End Function
End Class
