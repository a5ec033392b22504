Imports System.ComponentModel
Imports System.Threading

Imports ChartFX.WinForms
Imports ChartFX.WinForms.Adornments
Imports ChartFX.WinForms.Annotation
Imports ChartFX.WinForms.Financial
Imports MelneVioInterfaces

Namespace Controls
    ''' <summary>
    ''' Derived from ChartFX, this class adds specific functionalities to manage financial series
    ''' </summary>
    Public Class PTChartFX
        Inherits ChartFX.WinForms.Chart

        Public Enum MouseDragDrawings As Integer
            Draging
            DrawingGann
            DrawingFibonacciArcs
            DrawingFibonacciFan
            DrawingFibonacciRetracements
            DrawingFibonacciTimeZones
            DrawingMidpointTirone
            DrawingMeanTirone
            DrawingSpeedResistanceLines
            DrawingQuadrantLines
            TrendLine
            AnnotationText
            AnnotationBallon
            AnnotationArrow
        End Enum

#Region "Properties"


        'financial data table
        Private m_dtFinancial As New DataTable
        Private m_dtUpdates As DataTable

        ''' <summary>
        ''' Allows to lock the thread between intraday data arrival and update initialization
        ''' </summary>
        Private m_lock As New Object

        Private mChartFXFinancial As ChartFX.WinForms.Financial.Financial

        Private mChartAnnotations As New Annotations

#End Region

#Region "Initialization"

        ''' <summary>
        ''' The order matters. The Financial extension is attached first, then the columns are
        ''' created and mapped, and only then is the table bound, so the binding finds the field
        ''' maps in place.
        ''' </summary>
        Public Sub New()

            mChartFXFinancial = New Financial
            mChartFXFinancial.Chart = Me

            InitializeFinacialDataTable()

            InitializeFinancial()

            MyBase.DataSource = m_dtFinancial

            Initialize()

        End Sub

        ''' <summary>
        ''' Create the data table either attached to the chart or not
        ''' </summary>
        Private Sub InitializeFinacialDataTable()
            ' Columns are matched to the chart by these names in InitializeFinancial, so a rename
            ' here must be repeated there and in AddData.
            m_dtFinancial.Columns.Add(New DataColumn("Date", GetType(DateTime)))
            m_dtFinancial.Columns.Add(New DataColumn("Open", GetType(Double)))
            m_dtFinancial.Columns.Add(New DataColumn("High", GetType(Double)))
            m_dtFinancial.Columns.Add(New DataColumn("Low", GetType(Double)))
            m_dtFinancial.Columns.Add(New DataColumn("Close", GetType(Double)))
            m_dtFinancial.Columns.Add(New DataColumn("OpenDate", GetType(DateTime)))
        End Sub

        ''' <summary>
        ''' Informs chartfx of how the data series are organized
        ''' </summary>
        Private Sub InitializeFinancial()

            MyBase.DataSourceSettings.Fields.Add(New FieldMap("Date", FieldUsage.XValue))
            MyBase.DataSourceSettings.Fields.Add(New FieldMap("Open", FieldUsage.Value))
            MyBase.DataSourceSettings.Fields.Add(New FieldMap("High", FieldUsage.Value))
            MyBase.DataSourceSettings.Fields.Add(New FieldMap("Low", FieldUsage.Value))
            MyBase.DataSourceSettings.Fields.Add(New FieldMap("Close", FieldUsage.Value))
            ' OpenDate feeds the group labels turned on in Initialize. AddData writes
            ' Date.MinValue, so every row gets the same group value.
            MyBase.DataSourceSettings.Fields.Add(New FieldMap("OpenDate", FieldUsage.Groups))

            'FinancialSettings properties
            Me.mChartFXFinancial.DataBindingSettings.LowSeries = 2
            ' Value series are numbered in the order their fields were mapped (Open 0, High 1, Low
            ' 2, Close 3). Date and OpenDate are not values, so they take no index.
            mChartFXFinancial.DataBindingSettings.OpenSeries = 0
            mChartFXFinancial.DataBindingSettings.CloseSeries = 3
            mChartFXFinancial.DataBindingSettings.HighSeries = 1

            ' Only four value series are mapped, so none of them is read as volume.
            mChartFXFinancial.DataBindingSettings.Default4SeriesHaveVolume = False

            mChartFXFinancial.ShowPanesTitle = ShowPanesTitle.WhenMultiPane

        End Sub

        Private Sub Initialize()
            Me.ExtraStyle = Me.ExtraStyle Or ChartStyles.GroupLabels
            Me.AxisX.Style = Me.AxisX.Style Or AxisStyles.Break

            MyBase.Extensions.Add(mChartAnnotations)
        End Sub

#End Region

        ''' <summary>
        ''' Maps a mouse x to a point index. For example, with the pane starting at 50, x = 170 and
        ''' 12 pixels per unit, 120 / 12 gives index 10. The result is clamped to 0 through Points -
        ''' 1, so with no points it returns -1.
        ''' </summary>
        Public Function ComputeXAxisDataIndexFromPixel(ByVal x As Integer) As Integer
            Dim rect As Rectangle = MyBase.MainPane.BoundingRectangle()
            Dim valAtx As Integer
            Dim xPix As Integer = x - rect.X
            If xPix < 0 Then xPix = 0
            If xPix > rect.Width Then xPix = rect.Width
            valAtx = CInt(Math.Truncate(xPix / Me.AxisX.PixelsPerUnit))
            If valAtx < 0 Then valAtx = 0
            If valAtx > MyBase.Data.Points - 1 Then valAtx = MyBase.Data.Points - 1
            Return valAtx
        End Function

#Region "Public Function"

        ''' <summary>
        ''' Resets the financial data
        ''' </summary>
        Public Sub ResetData()
            ' Clearing m_dtUpdates makes the next UpdatesDT call copy the emptied table instead of
            ' handing back a stale snapshot.
            SyncLock m_lock
                m_dtFinancial.Clear()
                m_dtUpdates = Nothing
            End SyncLock
        End Sub

        ''' <summary>
        ''' Counts only the chart table; pending rows in the updates copy are not included.
        ''' </summary>
        Public Function HasData()

            If m_dtFinancial.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Adds a CompanyPrices to the data table
        ''' </summary>
        Public Sub AddData(ByVal curCP As ICompanyPrices)

            ' Rows are appended in call order, and the chart shows them in that order.
            Dim row As DataRow
            row = m_dtFinancial.NewRow
            row("Date") = curCP.Prices.TradeDate
            row("Open") = curCP.Prices.PriceData(PriceValueTypes.Open)
            row("High") = curCP.Prices.PriceData(PriceValueTypes.High)
            row("Low") = curCP.Prices.PriceData(PriceValueTypes.Low)
            row("Close") = curCP.Prices.PriceData(PriceValueTypes.Close)
            row("OpenDate") = Date.MinValue

            m_dtFinancial.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Is a copy of the financial data table, it allows to store the updates before they
        ''' are copied into the real data table
        ''' </summary>
        Public ReadOnly Property UpdatesDT() As DataTable
            Get
                ' The copy is taken once and includes both schema and rows. Later calls return the
                ' same table until SyncUpdateswithChartData or ResetData clears it.
                SyncLock m_lock
                    If m_dtUpdates Is Nothing Then
                        m_dtUpdates = m_dtFinancial.Copy
                    End If
                    Return m_dtUpdates
                End SyncLock

            End Get
        End Property


        ''' <summary>
        '''  Copies the data from updatesDT at the end of the financialDT thereby removing duplicates
        ''' </summary>
        Public Sub SyncUpdateswithChartData()

            SyncLock m_lock
                If m_dtUpdates IsNot Nothing Then

                    ' When the chart table or the updates copy is empty, nothing is merged and the
                    ' updates are simply dropped.
                    If m_dtFinancial.Rows.Count > 0 AndAlso m_dtUpdates.Rows.Count > 0 Then
                        'first remove the duplicates in the new rows of the financialDT
                        ' Leading chart rows are deleted until the first row's Date matches the
                        ' first update row. The rows the copy then holds beyond the chart's are the
                        ' bars opened since; they are appended after the updated last bar. For
                        ' example, chart D1..D5 and updates D2..D6: D1 goes, D5 goes, then updates
                        ' rows 3 and 4 (D5, D6) are added, giving D2..D6. Updates D1..D6 (no bar
                        ' dropped) give D1..D6 the same way. The last bar is kept, so a copy whose first
                        ' date the chart doesn't hold (its one bar's date moved by a quote) replaces it.
                        While m_dtFinancial.Rows.Count > 1 AndAlso m_dtFinancial.Rows(0)("Date").Equals(m_dtUpdates.Rows(0)("Date")) = False
                            m_dtFinancial.Rows(0).Delete()
                        End While
                        Dim intNumNewRows As Integer = m_dtUpdates.Rows.Count - m_dtFinancial.Rows.Count

                        ' The last bar is removed because it is replaced by its updated version
                        ' from the copy.
                        m_dtFinancial.Rows.RemoveAt(m_dtFinancial.Rows.Count - 1)

                        'add the updates
                        m_dtFinancial.Rows.Add(m_dtUpdates.Rows(m_dtUpdates.Rows.Count - (intNumNewRows + 1)).ItemArray)

                        'now add the bars opened since
                        If intNumNewRows > 0 Then
                            'add starting at the end 
                            For i As Integer = 0 To intNumNewRows - 1
                                m_dtFinancial.Rows.Add(m_dtUpdates.Rows(m_dtUpdates.Rows.Count - intNumNewRows + i).ItemArray)
                            Next
                        End If
                    End If

                    ' Cleared so the next UpdatesDT call copies the merged table.
                    m_dtUpdates = Nothing
                End If

            End SyncLock

        End Sub

#End Region

#Region "Property"

        ''' <summary>
        ''' Let access all the financial calculation
        ''' </summary>
        Public ReadOnly Property ChartFXFinancial() As Financial
            Get
                Return mChartFXFinancial
            End Get
        End Property
#End Region

        ''' <summary>
        ''' exposes chartfx annotations
        ''' </summary>
        Public ReadOnly Property ChartAnnotations() As Annotations
            Get
                Return mChartAnnotations
            End Get
        End Property

    End Class
End Namespace
