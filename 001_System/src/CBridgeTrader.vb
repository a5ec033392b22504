' Implements a COM-visible trading-client object that exposes account settings, identity and
' locale information through the IBridgeTrader interface. The constructor wires up a calendar and
' a remoting client, then SetContext clears all per-session state to defaults. Most account
' properties read on demand from the server response document held in m_xmlResponses, falling back
' to a fixed default when a tag is absent. ClientID, ExeVersion and the data folder are derived
' from the local machine and the hosting assembly; ClientID and ExeVersion are cached after first
' use and cleared again by SetContext.
#Region "Imports"

Imports System.Xml
Imports BridgeTraderInterfaces
Imports System.Web
Imports FxBPricesInterfaces
Imports System.Text
Imports ElsymLogger
Imports System.Runtime.InteropServices

#End Region

<ProgId("BTLNET.CBridgeTrader")> _
Partial Public Class CBridgeTrader
  Implements IBridgeTrader
  Implements IDisposable
  Implements IBTConnector

#Region "Declarations"

  Private Const clsDefaultLanguageCode As String = "en"
  Private Const clsDefaultCountryCode As String = "US"

  Private m_BTConfig As XmlDocument
  Private m_DefServersConfig As XmlDocument
  Private m_AppPrefix As String
  Private m_AppName As String
  Private m_AppCustomID As String
  Private m_RunForDays As Integer = 60000
  Private m_InactiveAccountCheckForExercise As Boolean
  Private m_ReportCategories As IReportCategoryCollection
  Private m_ConnEstablishingTimeout As Integer = 600000
  Private m_MinimumServerVersion As String = DefMinimumServerVersion
  Private m_CultureInfoDef As String
  Private m_locales() As IBridgeTraderLocale
  Private m_selLocale As IBridgeTraderLocale
  Private m_ThLogger As ThreadLogger
  Private WithEvents m_btRemote As BTRemotingClient
  Private objSymbolCollection As ISymbolCollection
  Private m_FxBPricesIClientRemote As IFxBPricesRemote2
  Private m_Accounts As IBTAccounts
  ''' <summary>
  ''' Defaults to this instance, which itself implements IBTConnector, until replaced through the
  ''' BTConnector property or sBTC.
  ''' </summary>
  Private m_BTConnector As IBTConnector = Me
  Private m_PortfolTotsSet As Boolean = False
  Private m_ClientID As String
  Private versExe As System.Version
  Private m_Stats As CFXBStats
  Private m_FullName As String
  Private m_Calendar As IFXCalendar
  Private m_Cache As Dictionary(Of CacheKeys, Object)
  Public _askAboveBidIsMinimumSpread As Boolean = False
  Friend m_ServerVersion As System.Version
  Private Const BufferLength As Integer = 1024
  ''' <summary>
  ''' Keyed by Guid, as is m_PendingOrders below.
  ''' </summary>
  Private m_OrderEvents As New Dictionary(Of Guid, System.Threading.AutoResetEvent)
  Private m_PendingOrders As New Dictionary(Of Guid, IOrders)

#End Region

#Region "Events"

#End Region

#Region " Methods "

  ''' <summary>
  ''' Because s is ByRef, a Nothing argument is replaced by a new calendar and the caller's variable
  ''' receives that same instance.
  ''' </summary>
  Sub New(ByRef s As IFXCalendar)
    If s Is Nothing Then s = New FxBPrices.CFXCalendar(False, "")
    m_Calendar = s
    ' Runs the reload handler once before subscribing, so current day data is applied even if no
    ' DaysReloaded event ever fires.
    OnDaysReloaded()
    ' The cast requires the Calendar property to hold an FxBPrices.CFXCalendar; any other
    ' IFXCalendar implementation throws InvalidCastException here.
    AddHandler CType(Calendar, FxBPrices.CFXCalendar).FXDays.DaysReloaded, AddressOf OnDaysReloaded
    m_btRemote = New BTRemotingClient(Me)
    ' Must follow creation of m_btRemote, since SetContext ends in ResetSession.
    SetContext(True)
  End Sub

  ''' <summary>
  ''' Returns the object to its pre-login state: identity strings are emptied so cached values such
  ''' as ClientID are rebuilt on next access, and one en-US locale becomes both the only entry and
  ''' the selected one.
  ''' </summary>
  Private Sub SetContext(ByVal firstTime As Boolean)
    Dim locale As IBridgeTraderLocale = Nothing
    m_AppPrefix = ""
    m_AppName = ""
    m_AppCustomID = ""
    m_CultureInfoDef = ""
    m_ClientID = ""
    m_FullName = ""
    versExe = Nothing
    m_BTConfig = Nothing
    m_DefServersConfig = Nothing
    m_ReportCategories = New CReportCatCol
    locale = New CLocale
    locale.Country = clsDefaultCountryCode
    locale.Language = clsDefaultLanguageCode
    ReDim m_locales(0)
    m_locales(0) = locale
    m_selLocale = locale
    ' Stats are created only on the first call, so later resets keep the existing statistics
    ' object.
    If firstTime Then
      m_Stats = New CFXBStats(Me)
    End If
    ResetSession(False)
  End Sub

  Friend Property BTConnector() As IBTConnector
    Get
      Return m_BTConnector
    End Get
    Set(value As IBTConnector)
      m_BTConnector = value
    End Set
  End Property

  Public Sub sBTC(ByRef btConn As IBTConnector)
    m_BTConnector = btConn
  End Sub

  Private Sub LoadCollections()
    m_ReportCategories = New CReportCatCol
  End Sub

  Private ReadOnly Property AppPrefix() As String Implements IBridgeTrader.AppPrefix
    Get
      Return m_AppPrefix

    End Get
  End Property

  Public ReadOnly Property ClientID() As String Implements IBridgeTrader.ClientID
    Get
      ' An empty or missing value means the ID has not been built yet; after success the result is
      ' cached until SetContext clears it.
      If m_ClientID Is Nothing OrElse m_ClientID.Length = 0 Then
        Dim VolNumber As Integer = 0
        Dim Size As ULong = 0
        Try
          ' Appending a separator before GetPathRoot ensures a root such as "C:\" is produced from
          ' the system directory path.
          Dim drive As New System.IO.DriveInfo(System.IO.Path.GetPathRoot(System.Environment.SystemDirectory & System.IO.Path.DirectorySeparatorChar))
          VolNumber = GetVolumeSerialNumber(drive)
          Size = CULng(drive.TotalSize)
          ' The ID has the form "<volume hash>-<total size in bytes>".
          m_ClientID = VolNumber.ToString & "-" & Size.ToString
        Catch ex As Exception
          ' VolNumber and Size stay 0 if the failure occurs before they are set, so the message
          ' shows how far the lookup got.
          Throw New System.Exception("error getting client id for drive: " & CStr(VolNumber) & ", " & CStr(Size), ex)
        End Try

      End If
      Return m_ClientID
    End Get
  End Property

  ''' <summary>
  ''' Managed code cannot read the volume serial; a stable hash of the volume's name and label
  ''' stands for it (0 to 2^31-1).
  ''' </summary>
  Private Function GetVolumeSerialNumber(ByVal drive As System.IO.DriveInfo) As Integer
    ' A 31-multiplier string hash seeded with 17. For the characters C, :, \ the running value
    ' goes 17, 594, 18472, 572724, and the label's characters continue the same recurrence.
    Dim h As Long = 17
    For Each c As Char In drive.Name & drive.VolumeLabel
      ' Masking to 31 bits after each step keeps h non-negative and small enough that h * 31
      ' cannot overflow Long, and lets CInt convert it without overflow.
      h = (h * 31 + AscW(c)) And &H7FFFFFFFL
    Next
    Return CInt(h)
  End Function

  Private Function GetApplicationAssembly() As Reflection.Assembly

    ' GetEntryAssembly returns Nothing when the process was started by unmanaged code, as with a
    ' COM host; the fallback is this library's own assembly.
    Dim asm As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()

    If asm Is Nothing Then
      asm = Reflection.Assembly.GetExecutingAssembly()

    End If

    Return asm

  End Function

  ''' <summary>
  ''' Builds "&lt;ApplicationData&gt;\&lt;assembly file name without extension&gt;\" with a trailing
  ''' separator, so callers can append file names directly.
  ''' </summary>
  Friend Function GetDataFolderName() As String

    Dim DataFolderName As String = ""
    Dim asm As Reflection.Assembly = GetApplicationAssembly()
    If asm Is Nothing Then Return DataFolderName
    ' CodeBase is a URI string; GetFileNameWithoutExtension still yields the file name because it
    ' works from the last separator.
    DataFolderName = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) _
                   & IO.Path.DirectorySeparatorChar _
                   & IO.Path.GetFileNameWithoutExtension(asm.CodeBase) _
                   & IO.Path.DirectorySeparatorChar

    Return DataFolderName
  End Function

  Public ReadOnly Property ExeVersion() As System.Version Implements IBridgeTrader.ExeVersion
    Get
      ' Cached after the first read; SetContext resets it to Nothing.
      If versExe Is Nothing Then
        versExe = GetApplicationAssembly().GetName.Version
      End If

      Return versExe
    End Get
  End Property

  Public ReadOnly Property AppName() As String Implements IBridgeTrader.AppName
    Get
      Return m_AppName
    End Get

  End Property

  Private ReadOnly Property BaseCurrency() As String Implements IBridgeTrader.BaseCurrency
    Get
      ' Account settings like this one are read from the server response document on every access,
      ' not stored.
      Return GetConfValue(m_xmlResponses, ServerstagBaseCurr)
    End Get
  End Property

  Private ReadOnly Property CanViewPremiumCharts() As Boolean Implements IBridgeTrader.CanViewPremiumCharts
    Get
      ' Premium charts are viewable exactly when a download URL is present; Len treats Nothing as
      ' length 0.
      If Len(PremiumChartsDownloadURL) > 0 Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property

  Private ReadOnly Property GroupNumber() As Integer Implements IBridgeTrader.GroupNumber
    Get
      Return GetIntConfValue(m_xmlResponses, GroupNumberstagBaseCurr, 0)
    End Get
  End Property

  Private ReadOnly Property CanGroupTrade() As Boolean Implements IBridgeTrader.CanGroupTrade
    Get
      Return GetBoolConfValue(m_xmlResponses, CanGroupTradestag, False)
    End Get
  End Property

  Private ReadOnly Property CanOverrideCommission() As Boolean Implements IBridgeTrader.CanOverrideCommission
    Get
      Return GetBoolConfValue(m_xmlResponses, canOverrideComm, False)
    End Get
  End Property

  Private ReadOnly Property CanTradeCash() As Boolean Implements IBridgeTrader.CanTradeCash
    Get
      ' True only when the TradeCashtag flag is set and the trader type is cashTrader.
      If GetBoolConfValue(m_xmlResponses, TradeCashtag, False) Then
        If TraderType = BridgeTraderInterfaces.BridgeTraderTraderTypes.cashTrader Then
          Return True
        End If
      End If
      Return False
    End Get
  End Property

  Private ReadOnly Property CanTradeForOthers() As Boolean Implements IBridgeTrader.CanTradeForOthers
    Get
      ' True only when the TradeCashtag flag is set and the person type is anything other than
      ' PersonTypeCustomer.
      If GetBoolConfValue(m_xmlResponses, TradeCashtag, False) Then
        If PersonType <> BridgeTraderInterfaces.BridgeTraderPersonTypes.PersonTypeCustomer Then
          Return True
        End If
      End If
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Maps LongFormstag to ordinal 0 and every other value to 2; no input yields 1.
  ''' </summary>
  Friend Function GetTemplateCatValueOrdinal(s As String) As Integer

    Select Case s
      Case LongFormstag
        Return 0
      Case Else
        Return 2
    End Select

  End Function

  Private ReadOnly Property CanTradeOptions() As Boolean Implements IBridgeTrader.CanTradeOptions
    Get
      ' True only when the TradeCashtag flag is set and the trader type is futuresTrader.
      If GetBoolConfValue(m_xmlResponses, TradeCashtag, False) Then
        If TraderType = BridgeTraderInterfaces.BridgeTraderTraderTypes.futuresTrader Then
          Return True
        End If
      End If
      Return False
    End Get
  End Property

  Private ReadOnly Property CashRoundingLength() As Integer Implements IBridgeTrader.CashRoundingLength
    Get
      Return GetIntConfValue(m_xmlResponses, CashRoundingLengthTag, 0)
    End Get
  End Property

  Private ReadOnly Property CompanyID() As Integer Implements IBridgeTrader.CompanyID
    Get
      ' A missing company tag yields -99, so callers can tell "not supplied" apart from a real
      ' company number.
      Return GetIntConfValue(m_xmlResponses, ServerstagCompID, -99)
    End Get
  End Property

  Private ReadOnly Property CurrentLocale() As IBridgeTraderLocale Implements IBridgeTrader.CurrentLocale
    Get
      Return m_selLocale
    End Get
  End Property

  Private ReadOnly Property DisableOpenSellOptions() As Boolean Implements IBridgeTrader.DisableOpenSellOptions
    Get
      Return GetBoolConfValue(m_xmlResponses, DisableOpenSellOptionsTag, False)
    End Get
  End Property

  Private ReadOnly Property IsDealer() As Boolean Implements IBridgeTrader.IsDealer
    Get
      Return GetBoolConfValue(m_xmlResponses, IsDealerTag, False)
    End Get
  End Property

  Public ReadOnly Property IsDemo() As Boolean Implements IBridgeTrader.IsDemo
    Get
      Return GetBoolConfValue(m_xmlResponses, IsDemostag, False)
    End Get
  End Property

  Private ReadOnly Property MarginPercentMaintenance() As Double Implements IBridgeTrader.MarginPercentMaintenance
    Get
      Return GetDblConfValue(m_xmlResponses, MarginPercentMaintenanceTag, 0)
    End Get
  End Property

  Private ReadOnly Property MarginPercentMinimum() As Double Implements BridgeTraderInterfaces.IBridgeTrader.MarginPercentMinimum
    Get
      Return GetDblConfValue(m_xmlResponses, MarginPercentMinimumTag, 0)
    End Get
  End Property

  Private ReadOnly Property MaxCommission() As Double Implements IBridgeTrader.MaxCommission
    Get
      Return GetDblConfValue(m_xmlResponses, MaxCommissiontag, 0)
    End Get
  End Property

  Private ReadOnly Property MaxOrderQuantity() As Integer Implements IBridgeTrader.MaxOrderQuantity
    Get
      Return GetIntConfValue(m_xmlResponses, MaxOrder_Quantity, 0)
    End Get
  End Property

  Private Property MinimumServerVersion() As String Implements IBridgeTrader.MinimumServerVersion
    Get
      ' Starts at DefMinimumServerVersion and changes only when set through the interface;
      ' SetContext does not reset it.
      Return m_MinimumServerVersion

    End Get
    Set(ByVal Value As String)
      m_MinimumServerVersion = Value
    End Set
  End Property

  Private ReadOnly Property OfficeNumber() As String Implements IBridgeTrader.OfficeNumber
    Get
      Return GetConfValue(m_xmlResponses, OfficeNumberTag)
    End Get
  End Property

  Private ReadOnly Property PersonLevel() As Integer Implements IBridgeTrader.PersonLevel
    Get
      Return GetIntConfValue(m_xmlResponses, PersonLevelTag, 0)
    End Get
  End Property

  Private ReadOnly Property PersonType() As BridgeTraderInterfaces.BridgeTraderPersonTypes Implements IBridgeTrader.PersonType
    Get
      ' The stored integer is cast directly, so a number with no matching enum member passes
      ' through unchanged; a missing tag gives 0.
      Return CType(GetIntConfValue(m_xmlResponses, PersonTypeTag, 0), BridgeTraderInterfaces.BridgeTraderPersonTypes)
    End Get
  End Property

  Private ReadOnly Property PremiumChartsDownloadURL() As String Implements IBridgeTrader.PremiumChartsDownloadURL
    Get
      ' Empty or missing here makes CanViewPremiumCharts False.
      Return GetConfValue(m_xmlResponses, PremiumChartsDownloadURLTag)
    End Get
  End Property

  Private ReadOnly Property PremiumChartsLogin() As String Implements IBridgeTrader.PremiumChartsLogin
    Get
      Return GetConfValue(m_xmlResponses, PremiumChartsLoginTag)
    End Get
  End Property

  Private ReadOnly Property PremiumChartsPassword() As String Implements IBridgeTrader.PremiumChartsPassword
    Get
      ' Read from the response document on each access like the other settings; nothing is cached
      ' locally.
      Return GetConfValue(m_xmlResponses, PremiumChartsPasswordTag)
    End Get
  End Property

#End Region

End Class
