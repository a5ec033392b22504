' Wraps one report's XML node and turns it into a request that fetches that report. Init must run
' first, because every property reads attributes of the stored node through GetAttribute with a
' fallback default. GetQueryString checks that the requested coverage is enabled and rejects dates
' after the server's clock. It then joins name="value" pairs separated by single spaces.
' GetReportResults adds a credential key and sends the string through CBridgeTrader.GetWebPage. It
' uses GET to the report's own servlet when a target is set, and otherwise POST to the shared
' report servlet.
Imports BridgeTraderInterfaces
Imports System.Xml

<System.Runtime.InteropServices.ProgId("BTLNET.CReport")> Public Class CReport
  Implements BridgeTraderInterfaces.IReport

#Region "Private objects and variables"
  Private ReportNode As XmlNode
  Private myBridgeTrader As BridgeTraderInterfaces.IBridgeTrader
#End Region

  ''' <summary>
  ''' Stores references only. The trader passed here must be a CBridgeTrader, or the cast in
  ''' GetReportResults fails.
  ''' </summary>
  Friend Sub Init(ByRef vnode As XmlNode, ByVal vBridgeTrader As IBridgeTrader)
    ReportNode = vnode
    myBridgeTrader = vBridgeTrader
  End Sub

#Region "Public Interface IReport"
  Private ReadOnly Property AllowEnterPersonNumber() As Boolean Implements BridgeTraderInterfaces.IReport.AllowEnterPersonNumber
    Get
      Return GetAttribute(ReportNode, btlAttrAllowEnterPersonNumber, False)
    End Get
  End Property

  Private ReadOnly Property DefaultPersonNumber() As String Implements BridgeTraderInterfaces.IReport.DefaultPersonNumber
    Get
      Dim personType As Short
      Dim defaultNumber As String
      Dim ret As String = ""
      ' personType stays 0 when the attribute is empty or not numeric.
      defaultNumber = GetAttribute(ReportNode, btlAttrDefaultPersonNumber, "")
      If IsNumeric(defaultNumber) Then
        personType = CShort(defaultNumber)
      End If
      ' A match with the user's own person type takes priority, e.g. attribute "2" for a type-2
      ' user returns UserID. Types not matched by any branch return "".
      If myBridgeTrader.PersonType = personType Then
        ret = myBridgeTrader.UserID
      ElseIf personType = 2 Then
        ' For attribute 2, advisors and traders get an empty number; any other user gets the
        ' office number.
        If myBridgeTrader.PersonType = BridgeTraderInterfaces.BridgeTraderPersonTypes.btlPersonAdvisor Or myBridgeTrader.PersonType = BridgeTraderInterfaces.BridgeTraderPersonTypes.btlPersonTrader Then
          ret = ""
        Else
          ret = myBridgeTrader.OfficeNumber
        End If
      ElseIf personType = 3 Then
        ret = "M"
      End If
      Return ret
    End Get
  End Property

  Private ReadOnly Property Hidden() As Boolean Implements BridgeTraderInterfaces.IReport.Hidden
    Get
      Return GetAttribute(ReportNode, btlAttrHidden, False)
    End Get
  End Property


  Private WriteOnly Property SetHidden() As Boolean
    Set(ByVal Value As Boolean)
      ' Stores the btlTrue or btlFalse constant, which is the form Hidden reads back.
      SetAttribute(ReportNode, btlAttrHidden, IIf(Value, btlTrue, btlFalse))
    End Set
  End Property

  Private ReadOnly Property ID() As String Implements BridgeTraderInterfaces.IReport.ID
    Get
      Return GetAttribute(ReportNode, btlAttrID, "")
    End Get
  End Property

  Private ReadOnly Property Name() As String Implements BridgeTraderInterfaces.IReport.Name
    Get
      Return GetAttribute(ReportNode, btlAttrReportName, "")
    End Get
  End Property

  Private ReadOnly Property ServletTarget() As String Implements BridgeTraderInterfaces.IReport.ServletTarget
    Get
      Return GetAttribute(ReportNode, btlAttrServletTarget, "")
    End Get
  End Property

  ''' <summary>
  ''' Each coverage counts as available only when its matching attribute on the node reads true; a
  ''' missing attribute means False.
  ''' </summary>
  Private Function DateCoverageAvailable(ByVal reportCoverage As BridgeTraderInterfaces.BridgeTraderReportCoverages) As Boolean Implements BridgeTraderInterfaces.IReport.DateCoverageAvailable
    Dim attribute As String = ""

    Select Case reportCoverage
      Case BridgeTraderInterfaces.BridgeTraderReportCoverages.btlReportCoverageDaily
        attribute = btlAttrDay
      Case BridgeTraderInterfaces.BridgeTraderReportCoverages.btlReportCoverageMonthly
        attribute = btlAttrMonth
      Case BridgeTraderInterfaces.BridgeTraderReportCoverages.btlReportCoverageYearly
        attribute = btlAttrYear
      Case BridgeTraderInterfaces.BridgeTraderReportCoverages.btlReportCoverageCurrent
        attribute = btlAttrSnapShot
    End Select

    Return GetAttribute(ReportNode, attribute, False)
  End Function

  Private Function GetQueryString(ByVal reportCoverage As BridgeTraderReportCoverages, ByVal personNumber As String, ByVal dateRequested As Date) As String Implements BridgeTraderInterfaces.IReport.GetQueryString
    Dim ReportCoverageAttribute As String
    Dim target As String
    Dim queryString As String = ""

    ' An unavailable coverage returns an empty string rather than raising an error.
    If Not DateCoverageAvailable(reportCoverage) Then
      Return queryString
    End If

    ReportCoverageAttribute = GetReportCoverageAttribute(reportCoverage)

    ' Compared against the server's time, not the local clock.
    If dateRequested > myBridgeTrader.ServerDateTime Then
      Err.Raise(btlCommentsDateFuture)
    End If

    target = GetAttribute(ReportNode, btlAttrTarget, "")

    queryString &= btlAttrReportID & btlEquals & btlQuote & ID & btlQuote

    queryString &= Space(1) & btlAttrSessionID & btlEquals & btlQuote & myBridgeTrader.SessionID & btlQuote

    ' A snapshot gets no date pairs here, only the year added below. Otherwise, e.g. 15 March
    ' gives date, month="3" and year for monthly; daily adds day="15"; yearly adds only date and
    ' year.
    If ReportCoverageAttribute.Equals(btlAttrSnapShot) Then
    Else
      queryString &= Space(1) & btlAttrDate & btlEquals & btlQuote & DateToDBDateWithoutQuote(dateRequested) & btlQuote

      If reportCoverage = BridgeTraderReportCoverages.btlReportCoverageYearly Then
      Else
        queryString &= Space(1) & btlAttrMonth & btlEquals & btlQuote & Month(dateRequested) & btlQuote
        If reportCoverage <> BridgeTraderReportCoverages.btlReportCoverageMonthly Then
          queryString &= Space(1) & btlAttrDay & btlEquals & btlQuote & Microsoft.VisualBasic.DateAndTime.Day(dateRequested) & btlQuote
        End If
      End If
    End If

    queryString &= Space(1) & btlAttrYear & btlEquals & btlQuote & Year(dateRequested) & btlQuote 'date year

    ' The person number and coverage pairs are appended only in the Else branch.
    If AllowEnterPersonNumber = False Then
      personNumber = DefaultPersonNumber
    Else
      ' An empty entry falls back to the report's default number.
      If Len(personNumber) = 0 Then
        personNumber = DefaultPersonNumber
      Else
      End If

      queryString &= Space(1) & btlAttrPersonNumber & btlEquals & btlQuote & personNumber & btlQuote
      queryString &= Space(1) & btlAttrReportCoverage & btlEquals & btlQuote & ReportCoverageAttribute & btlQuote
    End If

    ' The same test at the send step decides GET to the report's servlet versus POST to the shared
    ' one, so the two checks must stay alike.
    If (target.Length > 0) And (Not Me.ServletTarget.Equals(btlAttrTarget)) Then
      queryString &= Space(1) & btlAttrTarget & btlEquals & btlQuote & target & btlQuote
    End If

    queryString &= Space(1) & btlAttrOfficeNumber & btlEquals & btlQuote & myBridgeTrader.OfficeNumber & btlQuote
    Return queryString
  End Function

  Private Function GetReportResults(ByVal reportCoverage As BridgeTraderReportCoverages, ByVal personNumber As String, ByVal dateRequested As Date) As String Implements BridgeTraderInterfaces.IReport.GetReportResults
    Dim results As String
    Dim queryString As String = GetQueryString(reportCoverage, personNumber, dateRequested)

    ' The credential key carries the report ID. It is added here rather than in GetQueryString, so
    ' only the sent request includes it.
    queryString &= Space(1) & btlAttrCredentialKey & btlEquals & btlQuote & Me.ID & btlQuote

    Dim target As String = GetAttribute(ReportNode, btlAttrTarget, "")
    Dim bridgeTrader As CBridgeTrader = CType(myBridgeTrader, CBridgeTrader)

    If (target.Length > 0) And (Not Me.ServletTarget.Equals(btlAttrTarget)) Then
      ' Both calls pass the reports timeout and the same trailing True flag; only the path and the
      ' GET/POST choice differ.
      results = CBridgeTrader.GetWebPage(bridgeTrader, myBridgeTrader.SiteURL, "/" & Me.ServletTarget, queryString, btlGetPost.btlUseGetMethod, myBridgeTrader.TimeoutReports, , True)
    Else
      results = CBridgeTrader.GetWebPage(bridgeTrader, myBridgeTrader.SiteURL, btlSBridgeTraderReportServlet, queryString, btlGetPost.btlUsePostMethod, myBridgeTrader.TimeoutReports, , True)
    End If

    Return results
  End Function
#End Region
End Class
