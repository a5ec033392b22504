' Copies the report categories and reports exposed by the bridge trader connection into local
' PTReportCategory and PTReport objects, and builds report URLs and an office account list from
' that connection. FetchReports clears and refills the public categories list and can raise the
' two availability flags for the current user's person type. GetCategory searches the categories
' of Main.ptApplication.reportsInfo, not those of the instance it is called on, so it finds
' nothing until FetchReports has run on that shared instance. GetQueryString reads the live bridge
' collections directly, so it does not depend on FetchReports. buildOfficeListing separately pulls
' accounts from the remoting client and keeps a sorted subset of them.
Imports Models
Imports ProTrader.Interfaces
Imports ProTrader.Utilities
Imports ProTrader.Main
Imports BridgeTraderInterfaces

Namespace Base

    Public Class PTReports
        Public Const contractSpecCategory As String = "1"
        Public Const contractSpecReportId As String = "8"
        Public Const officeCategory As String = "2"
        Public Const dealerSummaryReportId As String = "39"
        Public Const transactionListingReportId As String = "38"
        ''' <summary>
        ''' Supplies the bridge trader connection, the application URL, the session ID and the
        ''' server time that every method here depends on.
        ''' </summary>
        Private mApplication As PTApplication
        ''' <summary>
        ''' Stays Nothing until buildOfficeListing gets a non-Nothing account collection, and keeps
        ''' its last value when a later call gets none.
        ''' </summary>
        Private mOfficeListing As List(Of accountInfoStruct)
        ''' <summary>
        ''' Timeout in seconds passed to GetURLAsString for the office listing request.
        ''' </summary>
        Protected mTineOutInSec As Integer = 10

        ''' <summary>
        ''' Untyped list of PTReportCategory objects, replaced by each FetchReports call;
        ''' GetCategory casts every element back to PTReportCategory.
        ''' </summary>
        Public categories As New ArrayList
        ''' <summary>
        ''' Only FetchReports sets these two flags, and it only ever sets them to True, so a flag
        ''' that was set stays True across later fetches.
        ''' </summary>
        Private mDealerSummaryIsAvailable As Boolean
        Private mTransactionListingIsAvailable As Boolean

        Public ReadOnly Property officeListing As List(Of accountInfoStruct)
            Get
                Return mOfficeListing
            End Get
        End Property

        Public ReadOnly Property transactionListingIsAvailable() As Boolean
            Get
                Return mTransactionListingIsAvailable
            End Get
        End Property

        Public ReadOnly Property dealerSummaryIsAvailable() As Boolean
            Get
                Return mDealerSummaryIsAvailable
            End Get
        End Property

        ''' <summary>
        ''' Only stores the application reference; nothing is fetched until FetchReports or
        ''' buildOfficeListing is called.
        ''' </summary>
        Public Sub New(ByRef app As PTApplication)
            mApplication = app
        End Sub

        ''' <summary>
        ''' Builds one PTReportCategory per bridge category and one PTReport per report inside it,
        ''' in bridge order. Any exception ends the fetch silently and leaves whatever categories
        ''' were added up to that point.
        ''' </summary>
        Public Sub FetchReports()
            Try
                Dim comReportCategory As IReportCategory
                Dim comReport As IReport
                Dim ptCategory As PTReportCategory

                ' Clearing first keeps a repeated fetch from duplicating categories; when the
                ' bridge reports no categories the list is left empty.
                categories.Clear()
                If mApplication.bridgeTrader.ReportCategories.Count < 1 Then Exit Sub

                ' The bridge collections are indexed from 1, hence i + 1: with Count 3, i runs 0
                ' to 2 and reads items 1, 2 and 3.
                For i As Integer = 0 To mApplication.bridgeTrader.ReportCategories.Count - 1
                    comReportCategory = mApplication.bridgeTrader.ReportCategories(i + 1)
                    ptCategory = New PTReportCategory(comReportCategory)
                    categories.Add(ptCategory)
                    For r As Integer = 0 To comReportCategory.Reports.Count - 1
                        comReport = comReportCategory.Reports(r + 1)
                        ptCategory.reports.Add(New PTReport(comReport))

                        ' Only reports in the category whose ID equals the current user's person
                        ' type, converted with CStr to its numeric string, can raise the
                        ' availability flags.
                        If ptCategory.id = CStr(PTUser.currentUser.personType) Then

                            If comReport.ID = dealerSummaryReportId Then
                                mDealerSummaryIsAvailable = True

                            ElseIf comReport.ID = transactionListingReportId Then
                                mTransactionListingIsAvailable = True

                            End If
                        End If

                        comReport = Nothing
                    Next

                    comReportCategory = Nothing
                Next

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Requests the office listing servlet with the current session ID and wraps the text it
        ''' returns in a PTXmlOfficeListing element, which gives the response a single root element.
        ''' </summary>
        Private Function GetQueryStringOfficeListing() As String
            Dim url As String
            Dim internet As PTInternet
            internet = New PTInternet()
            url = mApplication.ApplicationURL & "/servlets/OfficeListingXML?sessID=" & mApplication.SessionID.ToString()

            Return "<PTXmlOfficeListing>" & internet.GetURLAsString(url, mTineOutInSec, True) & "</PTXmlOfficeListing>"
        End Function

        ''' <summary>
        ''' Casting RemotingClient to IAccountInfoList with CType throws InvalidCastException if the
        ''' client does not implement that interface.
        ''' </summary>
        Public Sub buildOfficeListing()
            Dim accounts = CType(mApplication.bridgeTrader.RemotingClient, IAccountInfoList).GetAccounts()
            If accounts IsNot Nothing Then
                ' Keying by PersonNumber orders the result by person number; SortedList.Add throws
                ' ArgumentException if two kept accounts share a PersonNumber.
                Dim m As New SortedList(Of Integer, accountInfoStruct)
                For Each entry As DictionaryEntry In accounts
                    Dim accountInfo As accountInfoStruct = CType(entry.Value, accountInfoStruct)
                    ' Only accounts whose PersonType is 2 are kept.
                    If accountInfo.PersonType = 2 Then
                        m.Add(accountInfo.PersonNumber, accountInfo)
                    End If
                Next
                ' For kept person numbers 30, 12 and 25 the listing comes out in the order 12, 25,
                ' 30.
                mOfficeListing = m.Values.ToList()
            End If
        End Sub

        ''' <summary>
        ''' Finds the category and report by ID and throws if either is missing. For a report that
        ''' is not closed, requestedDate is ignored and replaced by the server time; CReport refuses
        ''' any later date.
        ''' </summary>
        Public Function GetQueryString(ByVal categoryId As String, ByVal reportId As String, ByVal personNumber As String, ByVal coverage As BridgeTraderReportCoverages, ByVal closed As Boolean, ByVal requestedDate As Date) As String
            Dim url As String
            Dim queryPars As String
            Dim category As IReportCategory = Nothing

            Try
                ' A linear, 1-based search by category ID.
                For i As Integer = 0 To mApplication.bridgeTrader.ReportCategories.Count - 1
                    category = mApplication.bridgeTrader.ReportCategories(i + 1)
                    If category.ID = categoryId Then
                        Exit For
                    End If
                    ' Resetting the variable on each miss means that a loop ending without a match
                    ' leaves it Nothing instead of holding the last category checked, so the check
                    ' after the loop can detect the miss.
                    category = Nothing
                Next
                If category Is Nothing Then Throw New Exception("Unable to find report category " & categoryId)

                Dim report As IReport = Nothing
                ' Same search pattern for the report inside the found category, with the same
                ' reset on each miss.
                For j As Integer = 0 To category.Reports.Count - 1
                    report = category.Reports(j + 1)
                    If report.ID = reportId Then
                        Exit For
                    End If
                    report = Nothing
                Next
                If report Is Nothing Then Throw New Exception("Unable to find report " & reportId & " category " & categoryId)

                If Not closed Then
                    requestedDate = mApplication.GetServerTime
                End If

                ' The bridge report formats coverage, person number and date into the query
                ' parameters, and those parameters are appended to the Report.jsp address.
                queryPars = report.GetQueryString(coverage, personNumber, requestedDate)
                url = mApplication.ApplicationURL & "/html/common/Report.jsp?" & queryPars
                Return url

            Catch ex As Exception
                ' Rethrows the original exception unchanged, so callers see the "Unable to find"
                ' messages and any error from the bridge.
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Returns the first category with a matching ID, or Nothing; matching is exact string
        ''' equality.
        ''' </summary>
        Public Function GetCategory(ByVal categoryId As String) As PTReportCategory
            Dim category As PTReportCategory
            For Each category In Main.ptApplication.reportsInfo.categories
                If category.id = categoryId Then
                    Return category
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' A snapshot of an IReport's values taken at construction; later changes on the bridge
        ''' object are not reflected here.
        ''' </summary>
        Public Class PTReport

            Public id As String
            Public name As String
            Public serverlet As String
            Public enableDTD As Boolean
            Public enableMTD As Boolean
            Public enableYTD As Boolean
            Public enableITD As Boolean
            Public defaultPersonNumber As String
            Public allowEnterPersonNumber As Boolean
            Public hidden As Boolean

            Public Sub New(ByRef comReport As IReport)
                id = comReport.ID
                name = comReport.Name
                serverlet = comReport.ServletTarget
                defaultPersonNumber = comReport.DefaultPersonNumber
                allowEnterPersonNumber = comReport.AllowEnterPersonNumber
                ' One flag per date coverage, each asked of the bridge report separately.
                enableDTD = comReport.DateCoverageAvailable(BridgeTraderReportCoverages.DayToDate)
                enableMTD = comReport.DateCoverageAvailable(BridgeTraderReportCoverages.MonthToDate)
                enableYTD = comReport.DateCoverageAvailable(BridgeTraderReportCoverages.YearToDate)
                enableITD = comReport.DateCoverageAvailable(BridgeTraderReportCoverages.InceptionToDate)
                hidden = comReport.Hidden
            End Sub
        End Class

        ''' <summary>
        ''' A snapshot of a bridge category whose numeric ID is also read as a person type; its
        ''' reports list starts empty and is filled by FetchReports.
        ''' </summary>
        Public Class PTReportCategory
            Public id As String
            Public name As String
            Public reports As New ArrayList
            Public hidden As Boolean
            Private mIsOffice As Boolean
            Private mIsAdmin As Boolean
            Private mIsAdminEmployee As Boolean
            Private mIsOfficeEmployee As Boolean
            Private mIsCustomer As Boolean
            Private mId As BridgeTraderPersonTypes

            Public ReadOnly Property isAdmin() As Boolean
                Get
                    Return mIsAdmin
                End Get
            End Property

            Public ReadOnly Property isAdminEmployee() As Boolean
                Get
                    Return mIsAdminEmployee
                End Get
            End Property

            Public ReadOnly Property isOffice() As Boolean
                Get
                    Return mIsOffice
                End Get
            End Property

            Public ReadOnly Property isOfficeEmployee() As Boolean
                Get
                    Return mIsOfficeEmployee
                End Get
            End Property

            Public ReadOnly Property isCustomer() As Boolean
                Get
                    Return mIsCustomer
                End Get
            End Property

            Public ReadOnly Property personType() As BridgeTraderPersonTypes
                Get
                    Return mId
                End Get
            End Property

            Public Sub New(ByRef comCategory As IReportCategory)
                id = comCategory.ID
                name = comCategory.Name
                hidden = comCategory.Hidden
                ' The category ID string is converted to a number and stored as the person type,
                ' so the same ID drives both personType and the flags below.
                mId = Conversion.StrToInt(id)
                ' Each line assigns the result of a comparison; at most one of these five flags
                ' can be True, and all are False when the ID matches none of the listed person
                ' types.
                mIsAdmin = mId = BridgeTraderPersonTypes.Admin
                mIsAdminEmployee = mId = BridgeTraderPersonTypes.AdminEmployee
                mIsOffice = mId = BridgeTraderPersonTypes.Office
                mIsOfficeEmployee = mId = BridgeTraderPersonTypes.OfficeEmployee
                mIsCustomer = mId = BridgeTraderPersonTypes.Customer
            End Sub

            ''' <summary>
            ''' Returns the first report with a matching ID, or Nothing when no report in this
            ''' category has it.
            ''' </summary>
            Public Function GetReport(ByVal reportId As String) As PTReport
                Dim report As PTReport
                For Each report In reports
                    If report.id = reportId Then
                        Return report
                    End If
                Next

                Return Nothing
            End Function
        End Class
    End Class
End Namespace
