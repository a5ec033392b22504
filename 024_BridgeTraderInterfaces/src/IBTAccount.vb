Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Inherits IDisposable. The AccountUpdate and Update events both use AccountUpdateHandler, so
    ''' one handler method can subscribe to either.
    ''' </summary>
    Public Interface IBTAccount
        Inherits IDisposable
        ReadOnly Property AccountNumber As String
        Event AccountUpdate As AccountUpdateHandler
        Function BalanceInfo(ByVal AccountNumber As String) As IBTAccountBalanceInfo
        Function DefaultCommission(ByVal commType As BridgeTraderCommissionType) As Double
        Sub Reload()
        ''' <summary>
        ''' ClosedCancelledPositions, OpenPositions, GroupPositions and Balances return untyped
        ''' ArrayList, so items need a cast. The summary methods return typed List(Of
        ''' IBTAccountProductSummary).
        ''' </summary>
        Function ClosedCancelledPositions(RequestDate As Date, DateCoverage As BridgeTraderReportCoverages) As ArrayList
        ''' <summary>
        ''' OptionSummary and SpotSummary each have an overload with and without an AccountNumber.
        ''' </summary>
        Function OptionSummary(Product As String) As List(Of IBTAccountProductSummary)
        Function OptionSummary(AccountNumber As String, Product As String) As List(Of IBTAccountProductSummary)
        Function SpotSummary(Product As String) As List(Of IBTAccountProductSummary)
        Function SpotSummary(AccountNumber As String, Product As String) As List(Of IBTAccountProductSummary)
        ''' <summary>
        ''' OpenPosition looks up by OrderNumber and OpenPositionByPositionNumber by position
        ''' number. GroupOpenPosition and OpenPositionByGroupOrderNumber take a group order number,
        ''' all as Long.
        ''' </summary>
        Function OpenPosition(OrderNumber As Long) As IBTOpenPosition
        Function OpenPositions() As ArrayList
        Event Update As AccountUpdateHandler
        Function OpenPositionByPositionNumber(ByVal PositionNumber As Long) As IBTOpenPosition
        Function GroupPositions() As ArrayList
        Function OpenPositionByGroupOrderNumber(ByVal GroupOrderNumber As Long, ByVal AccountNumber As String) As IBTOpenPosition
        ''' <summary>
        ''' CustomSummaries returns a Dictionary keyed by String. putOrCall and book are Nullable,
        ''' so Nothing can be passed.
        ''' </summary>
        Function CustomSummaries(ByVal txnType As BridgeTraderTxnTypes, ByVal putOrCall As Nullable(Of BridgeTraderOptionType), ByVal book As Nullable(Of BridgeTraderBookType)) As Dictionary(Of String, List(Of IBTAccountProductSummary))
        Function OptionSummaries() As List(Of IBTAccountProductSummary)
        Function SpotSummaries() As List(Of IBTAccountProductSummary)
        Function Balances() As ArrayList
        Function GroupOpenPosition(ByVal GroupOrderNumber As Long) As IBTOpenPosition
        ''' <summary>
        ''' EstimatedBalanceInfo has three overloads, each adding one argument: first
        ''' IsolateToNewOrders, then OverrideSpotPrice typed Object. NewOrders is an ArrayList in
        ''' all three.
        ''' </summary>
        Function EstimatedBalanceInfo(ByVal AccountNumber As String, ByVal NewOrders As ArrayList) As IBTAccountBalanceInfo
        Function EstimatedBalanceInfo(ByVal AccountNumber As String, ByVal NewOrders As ArrayList, ByVal IsolateToNewOrders As Boolean) As IBTAccountBalanceInfo
        Function EstimatedBalanceInfo(ByVal AccountNumber As String, ByVal NewOrders As ArrayList, ByVal IsolateToNewOrders As Boolean, ByVal OverrideSpotPrice As Object) As IBTAccountBalanceInfo
    End Interface
End Namespace
