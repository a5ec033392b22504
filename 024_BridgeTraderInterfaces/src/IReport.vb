Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Describes one report. DateCoverageAvailable says which BridgeTraderReportCoverages values
    ''' apply, and the two functions below take the same coverage, person and date arguments.
    ''' </summary>
    Public Interface IReport
        ReadOnly Property AllowEnterPersonNumber As Boolean
        ReadOnly Property DefaultPersonNumber As String
        ReadOnly Property Hidden As Boolean
        ReadOnly Property ID As String
        ReadOnly Property Name As String
        ReadOnly Property ServletTarget As String
        Function DateCoverageAvailable(ByVal reportCoverage As BridgeTraderReportCoverages) As Boolean
        Function GetQueryString(ByVal reportCoverage As BridgeTraderReportCoverages, ByVal personNumber As String, ByVal dateRequested As Date) As String
        Function GetReportResults(ByVal reportCoverage As BridgeTraderReportCoverages, ByVal personNumber As String, ByVal dateRequested As Date) As String
    End Interface
End Namespace
