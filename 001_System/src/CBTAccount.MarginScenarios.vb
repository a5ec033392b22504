' Records per-order margin scenario results and exports them as a "MarginDetails" DataTable.
' MarginScenarioDataRow holds one order's figures for one scenario index.
' MarginScenarioDataRowCollection.AddScenarioRow stores each row and, under SPAN, keeps running
' per-scenario totals of profit/loss and long-option impact keyed by ScenarioIndex. ToDataTable
' writes the rows that pass m_rowFilter and reads those totals back through GetScenarioBookValue
' and GetScenarioLongOptionImpact, so every row should be added before exporting. The small
' structures and enums at the end are shared helper types for the account.
Option Strict On

Imports BridgeTraderInterfaces
Imports MibeVanPricesInterfaces

Partial Public Class CBTAccount
    Implements IBTAccount

#Region "MarginScenarioDataRow"

    ''' <summary>
    ''' Holds the result of one order under one scenario; apart from ScenarioIndex, every field is
    ''' public and writable and is filled in after construction.
    ''' </summary>
    Protected Class MarginScenarioDataRow

        ''' <summary>
        ''' Used only to derive OrderNumber and may be Nothing, in which case OrderNumber is 0.
        ''' </summary>
        Private ReadOnly _Order As IOrder

        Friend Sub New(ByVal index As Integer, ByVal order As IOrder)
            Me.ScenarioIndex = index
            Me._Order = order
        End Sub

        Public ReadOnly ScenarioIndex As Integer
        Public MarginPercent As Double
        Public UseFixedMargin As Boolean
        Public DomesticInterest As Double
        Public ForeignInterest As Double
        Public BaseVolatility As Double
        Public RangeValue As Double
        Public ScenarioVolatility As Double
        Public OrderProfitLoss As Double
        Public UnderlyingBasis As Double
        ''' <summary>
        ''' Starts at 0, so a row that never sets it adds nothing to its scenario's long-option
        ''' total in AddScenarioRow.
        ''' </summary>
        Public OrderLongOptionImpact As Double = 0
        Public RangeMultiplier As Double

        ''' <summary>
        ''' When set, ToDataTable fills only the Exception column for this row and leaves the other
        ''' columns as DBNull.
        ''' </summary>
        Public Exception As System.Exception

        Public ReadOnly Property OrderNumber As Integer
            Get
                If Me._Order Is Nothing Then
                    Return 0
                ElseIf TypeOf Me._Order Is IOrderClose Then
                    ' A closing order reports the transaction it closes, so its row carries the
                    ' number of the opening trade rather than its own.
                    Return CInt(DirectCast(Me._Order, IOrderClose).OpenTransactionNumber)
                Else
                    ' Falls back to the text "0" when ExecutionResult or its TransactionNumber is
                    ' Nothing, so an order without an execution result gets 0.
                    Return CInt(If(Me._Order.ExecutionResult?.TransactionNumber, "0"))
                End If
            End Get
        End Property

    End Class

#End Region

#Region "MarginScenarioDataRowCollection"

    Partial Protected Class MarginScenarioDataRowCollection

        ''' <summary>
        ''' Every row is stored, but the per-scenario sums are kept only under SPAN. For example,
        ''' rows for scenario 3 with profit/loss -100 and then 40 leave a total of -60 for scenario
        ''' 3.
        ''' </summary>
        Public Sub AddScenarioRow(ByVal scenarioRow As MarginScenarioDataRow)
            Me.m_rows.Add(scenarioRow)

            If Me.m_calcStyle = MarginCalcStyle.SPAN Then
                Dim amount As Double
                ' The first row for a scenario seeds the total, and later rows for that scenario
                ' add to it.
                If Not Me.m_scenarioTotals.TryGetValue(scenarioRow.ScenarioIndex, amount) Then
                    amount = scenarioRow.OrderProfitLoss

                Else
                    amount += scenarioRow.OrderProfitLoss

                End If
                Me.m_scenarioTotals(scenarioRow.ScenarioIndex) = amount

                ' Long-option impacts are summed per scenario in the same way as profit/loss.
                If Me.m_scenarioOffsets.ContainsKey(scenarioRow.ScenarioIndex) Then
                    Me.m_scenarioOffsets(scenarioRow.ScenarioIndex) += scenarioRow.OrderLongOptionImpact
                Else
                    Me.m_scenarioOffsets(scenarioRow.ScenarioIndex) = scenarioRow.OrderLongOptionImpact
                End If
            End If

        End Sub

        Public Function ToDataTable() As DataTable
            ' Caches the per-scenario lookups, so each scenario is read at most once for each kind
            ' of total during one export.
            Dim scenarioBookValues As New Dictionary(Of Integer, Double), scenarioLongOption As New Dictionary(Of Integer, Double)

            Dim table As New DataTable("MarginDetails")
            With table
                .Columns.Add("MarginIndex", GetType(Integer))
                .Columns.Add("MarginPercent", GetType(Double))
                .Columns.Add("LongOption", GetType(Boolean))
                .Columns.Add("ScenarioIndex", GetType(Integer))
                .Columns.Add("RangeMultiplier", GetType(Double))
                .Columns.Add("BaseVolatility", GetType(Double))
                .Columns.Add("ScenarioVolatility", GetType(Double))
                .Columns.Add("OrderNumber", GetType(Integer))
                .Columns.Add("Loser", GetType(Boolean))
                .Columns.Add("RangeValue", GetType(Double))
                .Columns.Add("DomesticInterest", GetType(Double))
                .Columns.Add("OrderProfitLoss", GetType(Double))
                .Columns.Add("ForeignInterest", GetType(Double))
                .Columns.Add("UnderlyingBasis", GetType(Double))
                .Columns.Add("MarginValue", GetType(Double))
                .Columns.Add("ScenarioLongOption", GetType(Double))
                .Columns.Add("ScenarioBookValue", GetType(Double))
                .Columns.Add("Exception", GetType(String))
            End With

            ' An empty collection yields a table with columns and no rows.
            If Me.m_rows.Count > 0 Then
                ' The m_rowFilter predicate decides which stored rows become
                ' table rows. Rows it rejects still count in the scenario totals.
                For Each scenarioRow In Me.m_rows.Where(Me.m_rowFilter)
                    Dim row As DataRow = table.NewRow()
                    ' The Exception column is always filled, either with the error message or with
                    ' a marker that names the calc style.
                    row("Exception") = If(scenarioRow.Exception Is Nothing,
                                          String.Format("No Exceptions ({0})", Me.m_calcStyle.ToString()),
                                          scenarioRow.Exception.Message)

                    If scenarioRow.Exception Is Nothing Then
                        row("MarginIndex") = Me.MarginIndex
                        row("MarginPercent") = scenarioRow.MarginPercent
                        row("MarginValue") = Me.MarginValue
                        row("OrderNumber") = scenarioRow.OrderNumber
                        row("ScenarioIndex") = scenarioRow.ScenarioIndex
                        row("RangeValue") = scenarioRow.RangeValue
                        row("ScenarioVolatility") = scenarioRow.ScenarioVolatility
                        row("OrderProfitLoss") = scenarioRow.OrderProfitLoss

                        Dim scenarioBookValue As Double
                        If Not scenarioBookValues.TryGetValue(scenarioRow.ScenarioIndex, scenarioBookValue) Then
                            ' Returns the summed profit/loss for the scenario. It is 0 when no
                            ' total exists, and AddScenarioRow builds totals only under SPAN.
                            scenarioBookValue = Me.GetScenarioBookValue(scenarioRow.ScenarioIndex)
                            scenarioBookValues(scenarioRow.ScenarioIndex) = scenarioBookValue
                        End If
                        row("ScenarioBookValue") = scenarioBookValue
                        row("UnderlyingBasis") = scenarioRow.UnderlyingBasis
                        row("RangeMultiplier") = scenarioRow.RangeMultiplier

                        ' Under NFA these SPAN-only columns remain DBNull.
                        If Me.m_calcStyle = MarginCalcStyle.SPAN Then
                            row("LongOption") = scenarioRow.UseFixedMargin
                            row("DomesticInterest") = scenarioRow.DomesticInterest
                            row("ForeignInterest") = scenarioRow.ForeignInterest
                            row("BaseVolatility") = scenarioRow.BaseVolatility
                            ' Flags every row whose scenario equals LowestScenarioIndex, so all
                            ' orders in that scenario are marked, not just one.
                            row("Loser") = (scenarioRow.ScenarioIndex = Me.LowestScenarioIndex)
                            row("RangeValue") = scenarioRow.RangeValue
                            row("ScenarioVolatility") = scenarioRow.ScenarioVolatility

                            Dim scenarioLongOptionImpact As Double
                            If Not scenarioLongOption.TryGetValue(scenarioRow.ScenarioIndex, scenarioLongOptionImpact) Then
                                scenarioLongOptionImpact = Me.GetScenarioLongOptionImpact(scenarioRow.ScenarioIndex)
                                scenarioLongOption(scenarioRow.ScenarioIndex) = scenarioLongOptionImpact
                            End If
                            row("ScenarioLongOption") = scenarioLongOptionImpact
                        End If
                    End If

                    table.Rows.Add(row)
                Next
            End If

            Return table
        End Function

        ' * Scenario Book Value
        Friend Function GetScenarioBookValue(ByVal scenarioIndex As Integer) As Double
            Dim bookValue As Double
            ' Returns 0 for a scenario that has no stored total.
            Return If(Me.m_scenarioTotals.TryGetValue(scenarioIndex, bookValue), bookValue, 0)
        End Function

        ' * long options
        Private Function GetScenarioLongOptionImpact(ByVal scenarioIndex As Integer) As Double
            Dim longOptionImpact As Double
            ' Returns 0 for a scenario that has no stored long-option total.
            Return If(Me.m_scenarioOffsets.TryGetValue(scenarioIndex, longOptionImpact), longOptionImpact, 0)
        End Function

        ''' <summary>
        ''' Rows with an error are always included, and under NFA every row is included. Under SPAN
        ''' a row is included only if its order number is positive, so an order without an execution
        ''' result (number 0) is left out. Any other style includes nothing.
        ''' </summary>
        Private Function IncludeInDetails(ByVal scenarioRow As MarginScenarioDataRow) As Boolean
            If scenarioRow.Exception IsNot Nothing Then
                Return True

            ElseIf Me.m_calcStyle = MarginCalcStyle.NFA Then
                Return True

            ElseIf Me.m_calcStyle <> MarginCalcStyle.SPAN Then
                Return False

            Else
                Return scenarioRow.OrderNumber > 0
            End If
        End Function

    End Class

#End Region

    Private Structure PositionTotals
        Public FirstQuantity As Long
        Public FirstAmount As Double
        Public SecondQuantity As Long
        Public SecondAmount As Double
        Public ThirdAmount As Double
        Public FourthAmount As Double
        Public ThirdQuantity As Long
    End Structure

    ''' <summary>
    ''' SPAN has the value 0, so an unset field of this type reads as SPAN.
    ''' </summary>
    Protected Enum MarginCalcStyle As Integer
        SPAN = 0
        NFA = 1
    End Enum

    Private Structure DatedValue
        Public Value As Double
        Public Time As DateTime
    End Structure

    ''' <summary>
    ''' Pairs an option quote with an open position and a quantity, plus five numeric slots.
    ''' </summary>
    Private Structure OptionQuoteData
        Public Quote As IOptionQuote
        Public FirstValue As Double
        Public SecondValue As Double
        Public ThirdValue As Double
        Public FourthValue As Double
        Public FifthValue As Double
        Public Quantity As Long
        Public OpenPosition As IBTOpenPosition
    End Structure

    Private Enum GroupingLevel As Integer
        Account = 0
        Product = 1
    End Enum

End Class
