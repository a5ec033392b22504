' Builds a research grid of trading suggestions, one row per currency pair, and keeps its
' price-dependent columns current. On first show, RefreshGrid fetches an XML report, turns each
' FXpair node into a grid row through updateRow, and records the report's update and closing
' dates. Incoming prices reach OnFormUpdatePriceCore, which recomputes the net columns through
' currentPrices and merges them into the matching row. RefreshGrid and OnFormUpdatePriceCore take
' the same lock, so a price merge never runs during a reload. Clicking a tradeable trade cell
' builds orders with createIndependantOrders and opens an order result window.
Imports ProTrader.Utilities
Imports ProTrader.Forms
Imports ProTrader.Controls
Imports ProTrader.Base
Imports FxBPricesInterfaces

Imports ProTrader.Main
Imports System.Xml

Namespace Forms
Public Class PTFormOptionQuant
    Inherits PTFormPrices
    ''' <summary>
    ''' One editor button object, reused by the custom draw handler to paint every tradeable trade
    ''' cell as a button.
    ''' </summary>
    Private editButton As New DevExpress.XtraEditors.Controls.EditorButton
    ''' <summary>
    ''' Update time of the loaded report. RefreshGrid compares it with the caller's date to decide
    ''' whether to reload.
    ''' </summary>
    Private m_dateDataUpdated As Date
    ''' <summary>
    ''' Closing date read from the report. Title shows it only when it is later than the start of
    ''' 2000.
    ''' </summary>
    Private m_closingDate As Date
    ''' <summary>
    ''' Lock shared by RefreshGrid and OnFormUpdatePriceCore, so a price merge cannot touch rows
    ''' while the grid is being cleared and refilled.
    ''' </summary>
    Private m_objLock As Object

#Region " Constructor "

    Public Sub New()
        Me.New(False, False)
    End Sub

    ''' <summary>
    ''' The grid columns are created only outside the designer, and only if the string resources
    ''' exist (see CreateGridDS).
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, False)

        m_objLock = New Object

        Me.InitializeComponent()

        If Not Me.DesignMode Then


            ' Footer notice, with the current UTC year worked out each time the form is built.
            Me.lblFooter.Text = "© " & DateTime.UtcNow.Year & " Contoso Quant Labs LLC. All Rights Reserved. " & _
            "Duplication or distribution without permission is strictly prohibited and is a violation of " & _
            "United States copyright law.    NFA # 0000000"

            ' A form restored from a workspace keeps its saved size. A new form starts 1200 pixels
            ' wide, or the screen width less 20 if the primary screen is narrower.
            If Not LoadedByWorkspace Then
                Me.Width = 1200
                If Screen.PrimaryScreen.Bounds.Width < Me.Width Then
                    Me.Width = Screen.PrimaryScreen.Bounds.Width - 20
                End If
            End If

            Me.CreateGridDS()
            PTOptionQuantGridView.CreateLayout(DockStyle.Fill, DevExpress.Utils.WordWrap.NoWrap)

        End If

    End Sub
#End Region


    ''' <summary>
    ''' Reapplies the workspace grid style after the base class updates its own style, so theme
    ''' changes reach the grid.
    ''' </summary>
    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()
        PTOptionQuantGridView.Style = Main.workspace.styles.grid
    End Sub
    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return "OptionQuantFX" & Chr(153) & " Research"
        End Get
    End Property
    ''' <summary>
    ''' Adds the closing date, in long date format, through a parameterised string resource. A date
    ''' at or before the start of 2000, including the unset default, gives the plain title. Any
    ''' failure in the resource lookup also falls back to the plain title.
    ''' </summary>
    Public Overrides ReadOnly Property Title() As String
        Get
            Try
                If m_closingDate > #1/1/2000# Then
                    Return Me.DefaultTitle & " - " & mStrings.GetValueWithParms("lbl.tradingstrategiesasofclose", m_closingDate.ToString("D"))
                Else
                    Return Me.DefaultTitle
                End If
            Catch
            End Try
            Return Me.DefaultTitle()
        End Get
    End Property


    ''' <summary>
    ''' Scans the rows one by one and reports True as soon as a row's product text equals the
    ''' symbol's long name. The product column holds the slash form that updateRow produces, so the
    ''' match depends on SymbolLongName using the same form.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As ISymbol) As Boolean

        For rwIndex As Integer = 0 To PTOptionQuantGridView.DataRowCount - 1
            If PTOptionQuantGridView.GetRowCellValue(rwIndex, "col.product").ToString = Symbol.SymbolLongName Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Holds the shared lock for the whole update. Errors are logged, not rethrown, so one bad tick
    ''' does not stop later updates.
    ''' </summary>
    Protected Overrides Sub OnFormUpdatePriceCore(ByVal cp As FxBPricesInterfaces.ICompanyPrices)

        SyncLock m_objLock

            Try
                If Not cp Is Nothing Then

                    ' Filters rows by product. The update is applied only when exactly one row
                    ' matches, so a missing or duplicated pair is skipped.
                    Dim rows As PTGridTable = PTOptionQuantGridView.DataQueryRows("col.product = '" & cp.Prices.SymbolLongName & "'")

                    If Not rows Is Nothing AndAlso rows.Count = 1 Then
                        ' The key row names the product, so MergeData knows which grid row
                        ' receives the recomputed columns.
                        Dim primaryKey As New PTGridRow()
                        primaryKey.Add("col.product", cp.Prices.SymbolLongName)

                        Dim updatedValues As New PTGridRow
                        ' currentPrices returns only the six net and entry columns, so the merge
                        ' leaves every column from the report unchanged.
                        updatedValues = currentPrices(rows(0), cp)

                        PTOptionQuantGridView.MergeData(primaryKey, updatedValues, Nothing, False)

                    End If
                End If

            Catch ex As Exception
                Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg("optionQuant.UpdatePrice", ex)
            End Try

        End SyncLock

    End Sub

    ''' <summary>
    ''' Defines every grid column in the order shown. The string arrays are resource keys for band
    ''' and column captions; columns sharing a first key share a band. NotShownInGrid columns carry
    ''' the styles, icon paths and tradeable flags that updateRow writes and the custom draw and
    ''' mouse handlers read. Without string resources no column is created at all.
    ''' </summary>
    Private Sub CreateGridDS()
        If mStrings Is Nothing Then Exit Sub
        Me.PTOptionQuantGridView.CreateDataColumn("col.product", GetType(String), Nothing, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("SpotPrice", Nothing, Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("SpotTrend", Nothing, New String() {"col.spot", "col.market.trend"}, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.RichEdit, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("SpotTrendStyle", GetType(cellStyle), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("SpotTrendIcon", Nothing, Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("SpotTradeable", Nothing, Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("SpotTrade", Nothing, New String() {"col.spot", "col.execute.spot"}, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("SpotRiskPips", Nothing, New String() {"col.spot", "col.risk", "col.stop"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("SpotRiskNet", Nothing, New String() {"col.spot", "col.risk", "col.net"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("SpotTargetPips", Nothing, New String() {"col.spot", "col.target", "col.limit"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("SpotTargetNet", Nothing, New String() {"col.spot", "col.target", "col.net"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionExpiration", Nothing, New String() {"col.options", "col.expiry"}, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionATMVol", Nothing, New String() {"col.options", "col.atm.impl.vol"}, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionVol", Nothing, New String() {"col.options", "col.historical.volatility"}, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionTrend", Nothing, New String() {"col.options", "col.volatility.trend"}, DevExpress.Utils.HorzAlignment.Near, ptGridColumnType.RichEdit, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionTrendStyle", GetType(cellStyle), Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionVI", Nothing, Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionVIText", Nothing, Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionVIIcon", Nothing, Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionTradeable", Nothing, Nothing, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.NotShownInGrid, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionTrade", Nothing, New String() {"col.options", "col.execute.option"}, DevExpress.Utils.HorzAlignment.Center, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionPutBuy", Nothing, New String() {"col.options", "col.puts", "col.buy"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionPutSell", Nothing, New String() {"col.options", "col.puts", "col.sell"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionCallBuy", Nothing, New String() {"col.options", "col.calls", "col.buy"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionCallSell", Nothing, New String() {"col.options", "col.calls", "col.sell"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionEntryPricePips", Nothing, New String() {"col.options", "col.entry.price", "col.pips"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionEntryPriceNet", Nothing, New String() {"col.options", "col.entry.price", "col.dollarsign"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionRiskPips", Nothing, New String() {"col.options", "col.risk", "col.pips"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionRiskNet", Nothing, New String() {"col.options", "col.risk", "col.dollarsign.loss"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionTargetPips", Nothing, New String() {"col.options", "col.target", "col.pips"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.Normal, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
        Me.PTOptionQuantGridView.CreateDataColumn("OptionTargetNet", Nothing, New String() {"col.options", "col.target", "col.dollarsign.profit"}, DevExpress.Utils.HorzAlignment.Far, ptGridColumnType.HigherLowerColorStyle, ptGridFormatType.Normal, False, -1, DevExpress.Utils.FormatType.None, Nothing, -1, Nothing, Nothing, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Reads the report's time stamp as an OLE Automation date serial. When the Config symbol is
    ''' "Realtime", or the node is missing, the function falls through and returns the default Date
    ''' value. RefreshGrid stores that value for its next change check.
    ''' </summary>
    Public Shared Function GetQuantUpdatedDate(ByVal xmlDoc As Xml.XmlDocument) As Date

#If Config <> "Realtime" Then
        Dim node As Xml.XmlNode = xmlDoc.SelectSingleNode("//FXpair/ReportTimeStamp")
        If Not node Is Nothing Then
            Try
                Return convertFromJulian(node.InnerText)
            Catch ex As Exception
            End Try
        End If
#End If
    End Function
    ''' <summary>
    ''' Reads the report's closing date the same way. A missing node gives the default Date value,
    ''' which Title treats as "no closing date".
    ''' </summary>
    Private Function GetQuantClosingDate(ByVal xmlDoc As Xml.XmlDocument) As Date
        Dim node As Xml.XmlNode = xmlDoc.SelectSingleNode("//FXpair/ReportDate")
        If Not node Is Nothing Then
            Try
                Return convertFromJulian(node.InnerText)
            Catch ex As Exception
            End Try
        End If

    End Function

    ''' <summary>
    ''' Asks the remoting client for the report as XML, passing the user and the server time. The
    ''' XML that comes back wraps the real report as text, so the outer document's InnerText is
    ''' parsed a second time. That inner document is returned. A parse failure throws to the caller.
    ''' </summary>
    Public Shared Function GetQuantXML() As Xml.XmlDocument
        Dim strReportXML As String = CType(Main.ptApplication.BTRemotingClient, BTRemotingClient).RunReport("optionquantfx", Main.ptApplication.bridgeTrader.UserID, Main.ptApplication.bridgeTrader.ServerDateTime().ToString, "dtd", BridgeTraderInterfaces.BridgeTraderReportFormats.XML)

        Dim xml As New Xml.XmlDocument
        xml.LoadXml(strReportXML)

        Dim returnXML As New Xml.XmlDocument
        returnXML.LoadXml(xml.InnerText)

        Return returnXML
    End Function

    ''' <summary>
    ''' Reloads when the grid is empty or the caller's date differs from the stored one. The Shown
    ''' handler passes a fixed early date, and the empty grid forces the first load. After that, an
    ''' unchanged date makes the call a no-op.
    ''' </summary>
    Public Sub RefreshGrid(ByVal dateUpdated As Date)

        If PTOptionQuantGridView.DataRowCount = 0 OrElse dateUpdated <> m_dateDataUpdated Then 'data changed.

            SyncLock m_objLock

                ' Suspends grid updates while rows are cleared and re-added. EndDataUpdate sits in
                ' Finally, so the grid is never left suspended, even when the fetch or parse
                ' fails. After a failure the grid stays cleared, and the error is logged.
                PTOptionQuantGridView.BeginDataUpdate()

                PTOptionQuantGridView.DataClear(False)

                Try
                    Dim resultDoc As XmlDocument = GetQuantXML()
                    ' The stored dates change before the rows are added, so the next RefreshGrid
                    ' with this date is skipped even if adding the rows later fails.
                    m_dateDataUpdated = GetQuantUpdatedDate(resultDoc)
                    m_closingDate = GetQuantClosingDate(resultDoc)

                    ' Only a form opened directly, not one restored from a workspace, tells the
                    ' main form the data date.
                    If Not Me.mCreatedByWorkspaceLoad Then mainForm.UpdateOptionQuantViewDate(m_dateDataUpdated)
                    SetWindowTitle()

                    ' Each FXpair node becomes one row. updateRow catches its own errors and still
                    ' returns a row, possibly filled only in part.
                    For Each node As XmlNode In resultDoc.SelectNodes("//FXpair")
                        Dim row As PTGridRow = updateRow(node)
                        PTOptionQuantGridView.AddData(row, False)
                    Next

                Catch ex As Exception
                    Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg(ex)
                Finally
                    PTOptionQuantGridView.EndDataUpdate()
                End Try
            End SyncLock

        End If

    End Sub
    Private Function RoundDoubleToString(ByVal strInput As String, ByVal roundDigits As Integer, Optional ByVal format As String = "0", Optional ByVal multiplier As Integer = 1) As String
        Try
            Return Math.Round(toDouble(strInput) * multiplier, roundDigits).ToString(format)
        Catch ex As Exception
            Try
                Return Math.Round(0@, roundDigits).ToString(format)
            Catch
                Return ""
            End Try

        End Try
    End Function
    ''' <summary>
    ''' Selects a child by relative XPath. A missing node, or any failure reading its text, gives an
    ''' empty string, so callers can chain string calls without null checks.
    ''' </summary>
    Private Function getNodeText(ByRef curNode As XmlNode, ByVal node As String) As String
        Dim myNode As XmlNode = curNode.SelectSingleNode(node)
        Dim value As String = ""
        Try
            If Not myNode Is Nothing Then
                value = myNode.InnerText
                If value Is Nothing Then
                    value = ""
                End If
            End If
        Catch ex As Exception
            value = ""
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Trims the text and adds a "0" before a leading decimal point. It then parses with invariant
    ''' culture and any number style, so ".5" gives 0.5, and text that does not parse gives 0.
    ''' </summary>
    Private Function toDouble(ByVal val As String) As Double
        Dim valDbl As Double = 0
        val = val.Trim
        If val.StartsWith(".") Then val = "0" & val
        Double.TryParse(val, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, valDbl)
        Return valDbl
    End Function
    ''' <summary>
    ''' Reads a node as a number and formats it as a price for the symbol. A missing or unparseable
    ''' node counts as 0 and returns ShowForZero.
    ''' </summary>
    Private Function getNodePips(ByRef curNode As XmlNode, ByVal node As String, ByVal Symbol As String, Optional ByVal ShowForZero As String = "") As String
        Dim strValue As String = getNodeText(curNode, node)
        Dim value As Double = toDouble(strValue)
        Return getPipsAsString(value, Symbol, ShowForZero)

    End Function

    ''' <summary>
    ''' Zero is shown as ShowForZero, which defaults to empty, so empty cells mean "no value". Other
    ''' values use the symbol's price formatting.
    ''' </summary>
    Private Function getPipsAsString(ByVal value As Double, ByVal Symbol As String, Optional ByVal ShowForZero As String = "") As String
        If value = 0 Then
            Return ShowForZero
        Else
            Return Format.FormatPrice(value, Symbol, False)
        End If
    End Function

    Private Function getNodeCashAmount(ByRef curNode As XmlNode, ByVal node As String) As String
        Dim strValue As String = getNodeText(curNode, node)
        Dim value As Double = toDouble(strValue)
        Return getCashAmount(value)
    End Function
    ''' <summary>
    ''' Rounds to whole units with thousands separators and shows negatives in parentheses without a
    ''' sign. For example, -1234.6 gives "(1,235)". With only # placeholders, zero formats as an
    ''' empty string.
    ''' </summary>
    Private Function getCashAmount(ByVal val As Double) As String
        Return val.ToString("###,###,###,###;(###,###,###,###)")

    End Function

    ''' <summary>
    ''' Val reads the leading number of the text, and FromOADate treats it as an OLE Automation day
    ''' serial. For example, 36526 gives the start of 2000. A serial outside the range FromOADate
    ''' accepts throws and returns a fixed 1900 date.
    ''' </summary>
    Private Shared Function convertFromJulian(ByVal dateString As String) As Date
        Try
            Return Date.FromOADate(Val(dateString))
        Catch ex As Exception
            Return New Date(1900, 1, 1)
        End Try
    End Function
    ''' <summary>
    ''' Holds the per-cell colours that updateRow stores in the hidden style columns. The colours
    ''' are nullable, so an unset colour stays Nothing.
    ''' </summary>
    Private Class cellStyle
        ''' <summary>
        ''' Color Constructor
        ''' </summary>
        Public Sub New(ByVal ForeColor As System.Drawing.Color, ByVal BackColor As System.Drawing.Color)
            Me.ForeColor = ForeColor
            Me.BackColor = BackColor
        End Sub
        Public ForeColor As Nullable(Of System.Drawing.Color) = Nothing
        Public BackColor As Nullable(Of System.Drawing.Color) = Nothing
        Public BackColor2 As Nullable(Of System.Drawing.Color) = Nothing
    End Class


    ''' <summary>
    ''' Builds one grid row from an FXpair node: product, spot trend band and icon, spot and option
    ''' suggestions, up to four option legs, and finally the price-dependent columns from
    ''' currentPrices. Any exception is logged, and the row filled up to that point is still
    ''' returned and added to the grid.
    ''' </summary>
    Private Function updateRow(ByRef curNode As XmlNode) As PTGridRow
        Dim row As New PTGridRow
        Try
            Dim productSymbol As String = getNodeText(curNode, "Symbol")
            ' A six-letter pair without a slash is split after three letters, so "EURUSD" becomes
            ' "EUR/USD". A shorter symbol makes Substring throw, which ends the row early through
            ' the outer catch.
            If Not productSymbol.Contains("/") Then productSymbol = productSymbol.Substring(0, 3) & "/" & productSymbol.Substring(3, 3)
            row("col.product") = productSymbol

            row("SpotPrice") = getNodeText(curNode, "Last")
            row("SpotTrade") = getNodeText(curNode, "SpotTrade")

            Dim spotTrendCellStyle As New cellStyle(Nothing, Drawing.Color.LightGray)
            Dim spotTrendIcon As String = "arrow-right2.ptpp"
            Dim spotTrendValue As Double

            ' The trend indicator is rounded to a whole number and parsed back. An unparseable
            ' indicator counts as 0 and falls in the lowest band.
            Double.TryParse(RoundDoubleToString(getNodeText(curNode, "TrendIndicator"), 0, "0", 1), spotTrendValue)

            ' Bands are below 5, below 20, below 40, up to 60, up to 80, up to 95, and above 95.
            ' Each band sets its own background. From above 60 the text turns white. For example,
            ' 60 stays in the fourth band with black text, and 61 moves to the fifth with white
            ' text.
            If spotTrendValue < 5 Then
                spotTrendCellStyle.BackColor = Drawing.Color.FromArgb(255, 255, 255, 255)
                spotTrendCellStyle.ForeColor = Drawing.Color.Black
            ElseIf spotTrendValue < 20 Then
                spotTrendCellStyle.BackColor = Drawing.Color.FromArgb(255, 234, 241, 221)
                spotTrendCellStyle.ForeColor = Drawing.Color.Black

            ElseIf spotTrendValue < 40 Then
                spotTrendCellStyle.BackColor = Drawing.Color.FromArgb(255, 215, 228, 188)
                spotTrendCellStyle.ForeColor = Drawing.Color.Black

            ElseIf spotTrendValue <= 60 Then
                spotTrendCellStyle.BackColor = Drawing.Color.FromArgb(255, 194, 214, 154)
                spotTrendCellStyle.ForeColor = Drawing.Color.Black

            ElseIf spotTrendValue <= 80 Then
                spotTrendCellStyle.BackColor = Drawing.Color.FromArgb(255, 117, 146, 60)
                spotTrendCellStyle.ForeColor = Drawing.Color.White


            ElseIf spotTrendValue <= 95 Then
                spotTrendCellStyle.BackColor = Drawing.Color.FromArgb(255, 79, 98, 40)
                spotTrendCellStyle.ForeColor = Drawing.Color.White
            Else
                spotTrendCellStyle.BackColor = Drawing.Color.Black
                spotTrendCellStyle.ForeColor = Drawing.Color.White
            End If

            ' The SpotTrade text decides tradeability by its lower-case prefix. "wait", "ob" and
            ' "os" mean not tradeable. "buy" and "sell" set the direction, and a "!" anywhere
            ' picks the steeper arrow. Any other text is also not tradeable. Without a buy or
            ' sell, the icon stays the right-pointing arrow.
            If (getNodeText(curNode, "SpotTrade").ToLower.StartsWith("wait") Or getNodeText(curNode, "SpotTrade").ToLower.StartsWith("ob") Or getNodeText(curNode, "SpotTrade").ToLower.StartsWith("os")) Then
                row("SpotTradeable") = "no"
            ElseIf getNodeText(curNode, "SpotTrade").ToLower.StartsWith("buy") Then
                If getNodeText(curNode, "SpotTrade").Contains("!") Then
                    spotTrendIcon = "arrow-up2.ptpp"
                Else
                    spotTrendIcon = "arrow-up-right2.ptpp"
                End If
                row("SpotTradeable") = "buy"
            ElseIf getNodeText(curNode, "SpotTrade").ToLower.StartsWith("sell") Then
                If getNodeText(curNode, "SpotTrade").Contains("!") Then
                    spotTrendIcon = "arrow-down2.ptpp"
                Else
                    spotTrendIcon = "arrow-down-right2.ptpp"

                End If
                row("SpotTradeable") = "sell"
            Else
                row("SpotTradeable") = "no"
            End If

            row("SpotTrendStyle") = spotTrendCellStyle

            spotTrendIcon = Main.config.imageFileName(spotTrendIcon, False)
            If spotTrendIcon.Length > 0 Then
                spotTrendIcon = New System.IO.FileInfo(spotTrendIcon).FullName
            End If
            row("SpotTrendIcon") = spotTrendIcon
            ' Padded to two characters, so single-digit values line up with two-digit ones in the
            ' drawn cell.
            row("SpotTrend") = RoundDoubleToString(getNodeText(curNode, "TrendIndicator"), 0, "0", 1).PadLeft(2, " "c)

            row("SpotRiskPips") = getNodePips(curNode, "SpotRiskPips", productSymbol)
            ' The report's currency values go through the price formatter here. For tradeable rows
            ' with a current price, currentPrices later replaces both net columns.
            row("SpotRiskNet") = getNodePips(curNode, "SpotRiskCurrency", productSymbol)

            row("SpotTargetPips") = getNodePips(curNode, "SpotTargetPips", productSymbol)
            row("SpotTargetNet") = getNodePips(curNode, "SpotTargetCurrency", productSymbol)

            Dim rawExpiry As String = getNodeText(curNode, "Option1Expiration")
            Try
                ' Expects year, month and day digits in one string and reorders them as
                ' month/day/year. Text shorter than eight characters makes Substring throw, and
                ' the value is then read as an OLE Automation serial and shown as a culture short
                ' date. If that also fails, the cell stays unset.
                row("OptionExpiration") = rawExpiry.Substring(4, 2) & "/" & rawExpiry.Substring(6, 2) & "/" & rawExpiry.Substring(0, 4)
            Catch ex As Exception
                Try
                    row("OptionExpiration") = convertFromJulian(rawExpiry).ToString("d")
                Catch
                End Try
            End Try
            ' Both volatilities arrive as fractions and are shown as percentages with two
            ' decimals.
            row("OptionATMVol") = RoundDoubleToString(getNodeText(curNode, "AtMImpliedVolatility"), 2, "0.00", 100) & "%"
            row("OptionVol") = RoundDoubleToString(getNodeText(curNode, "HistoricalVolatility"), 2, "0.00", 100) & "%"


            row("OptionVI") = RoundDoubleToString(getNodeText(curNode, "VolatilityIndicator"), 0, "0", 1).PadLeft(2, " "c)
            row("OptionVIText") = getNodeText(curNode, "VItext")
            ' Builds the plain text of the option trend cell from the padded indicator, a run of
            ' spaces and the label. The custom draw handler replaces this with HTML when an icon
            ' path exists.
            row("OptionTrend") = " " & row("OptionVI").ToString() & " ".PadRight(10, " "c) & row("OptionVIText").ToString()

            Dim optionVolValue As Double
            Double.TryParse(RoundDoubleToString(getNodeText(curNode, "VolatilityIndicator"), 0, "0", 1), optionVolValue)
            Dim optionTrendStyle As New cellStyle(Drawing.Color.Black, Drawing.Color.FromArgb(255, 0, 128, 255))

            ' Option volatility bands are below 10, below 40, up to 60, up to 90, and above 90.
            ' From above 60 the text turns white. The colours passed to the constructor are always
            ' replaced by one of these branches.
            If optionVolValue < 10 Then
                optionTrendStyle.BackColor = Drawing.Color.FromArgb(255, 219, 229, 241)
                optionTrendStyle.ForeColor = Drawing.Color.Black
            ElseIf optionVolValue < 40 Then
                optionTrendStyle.BackColor = Drawing.Color.FromArgb(255, 184, 204, 228)
                optionTrendStyle.ForeColor = Drawing.Color.Black

            ElseIf optionVolValue <= 60 Then
                optionTrendStyle.BackColor = Drawing.Color.FromArgb(255, 149, 179, 215)
                optionTrendStyle.ForeColor = Drawing.Color.Black

            ElseIf optionVolValue <= 90 Then
                optionTrendStyle.BackColor = Drawing.Color.FromArgb(255, 55, 96, 145)
                optionTrendStyle.ForeColor = Drawing.Color.White


            Else
                optionTrendStyle.BackColor = Drawing.Color.FromArgb(255, 37, 64, 97)
                optionTrendStyle.ForeColor = Drawing.Color.White
            End If

            row("OptionTrendStyle") = optionTrendStyle


            Dim optionTrendDir As String = "arrow-right2.ptpp"

            ' The VItext label picks the icon: "rich" points up, "cheap" points down, and a "!"
            ' picks the steeper arrow. Any other label keeps the right arrow.
            If getNodeText(curNode, "VItext").ToLower.StartsWith("rich") Then
                If getNodeText(curNode, "VItext").Contains("!") Then
                    optionTrendDir = "arrow-up2.ptpp"
                Else
                    optionTrendDir = "arrow-up-right2.ptpp"
                End If
            ElseIf Not getNodeText(curNode, "VItext").ToLower.StartsWith("fair") AndAlso getNodeText(curNode, "VItext").ToLower.StartsWith("cheap") Then
                If getNodeText(curNode, "VItext").Contains("!") Then
                    optionTrendDir = "arrow-down2.ptpp"
                Else
                    optionTrendDir = "arrow-down-right2.ptpp"
                End If
            End If

            optionTrendDir = Main.config.imageFileName(optionTrendDir, False)
            If optionTrendDir.Length > 0 Then
                optionTrendDir = New System.IO.FileInfo(optionTrendDir).FullName
            End If

            row("OptionVIIcon") = optionTrendDir


            row("OptionTrade") = getNodeText(curNode, "OptionTrade")
            ' Unless the option suggestion starts with "wait", the strategy text itself is stored
            ' as the tradeable flag. createIndependantOrders later reads the strategy from the
            ' OptionTrade column.
            If getNodeText(curNode, "OptionTrade").ToLower().StartsWith("wait") Then
                row("OptionTradeable") = "no"
            Else
                row("OptionTradeable") = row("OptionTrade")
            End If
            ' Spreads up to four legs into the put/call and buy/sell strike columns. A missing
            ' buy/sell flag counts as buy, and any put/call text not starting with "p" counts as a
            ' call. A zero or missing strike formats as empty, and that leg is skipped. Two legs
            ' landing on the same column leave only the later strike.
            For i As Integer = 1 To 4
                Dim putCall As String = getNodeText(curNode, "Option" & i & "PC")
                Dim buySell As String = getNodeText(curNode, "Option" & i & "BS")

                Dim strike As String = getNodePips(curNode, "Option" & i & "Strike", productSymbol)
                If Len(buySell) = 0 Then buySell = "buy"

                If strike.Trim.Length > 0 Then
                    If putCall.ToLower.StartsWith("p") Then
                        If buySell.ToLower.StartsWith("b") Then
                            row("OptionPutBuy") = strike
                        Else
                            row("OptionPutSell") = strike
                        End If

                    Else
                        If buySell.ToLower.StartsWith("b") Then
                            row("OptionCallBuy") = strike
                        Else
                            row("OptionCallSell") = strike
                        End If

                    End If
                End If
            Next

            row("OptionEntryPricePips") = getPipsAsString(toDouble(getNodeText(curNode, "OptionEntryPips")), productSymbol)
            row("OptionEntryPriceNet") = getCashAmount(toDouble(getNodeText(curNode, "OptionEntryNet")))

            row("OptionRiskPips") = getNodePips(curNode, "OptionRiskPips", productSymbol)
            row("OptionRiskNet") = getNodeCashAmount(curNode, "OptionRiskCurrency")

            row("OptionTargetPips") = getNodePips(curNode, "OptionTargetPips", productSymbol)
            row("OptionTargetNet") = getNodeCashAmount(curNode, "OptionTargetCurrency")

            ' Fills the net and entry columns from the current price, so a freshly loaded row
            ' already shows the same values a later price tick would merge in.
            Dim cp As ICompanyPrices = Main.ptApplication.GetCurrentPrice(productSymbol)
            Dim currentPricedRows As PTGridRow = currentPrices(row, cp)

            For Each pair In currentPricedRows
                row(pair.Key) = pair.Value
            Next

        Catch ex As Exception
            Models.Application.ApplicationModel.AppMsgBox.LogErrorMsg(ex)
        End Try

        Return row
    End Function
    ''' <summary>
    ''' Formats the colour as #RRGGBB with two hex digits per channel and drops alpha. For example,
    ''' white gives "#FFFFFF".
    ''' </summary>
    Private Function colorToHex(ByVal color As System.Drawing.Color) As String
        Return "#" & color.R.ToString("X2") & color.G.ToString("X2") & color.B.ToString("X2")
    End Function

    ''' <summary>
    ''' Rewrites the two trend cells as small HTML tables with the value, the icon and, for options,
    ''' the label. The text colour comes from the cell appearance. Trade cells are painted by hand
    ''' when tradeable. Without an icon path the trend cells keep their default text.
    ''' </summary>
    Private Sub PTOptionQuantGridView_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles PTOptionQuantGridView.CustomDrawCell
        Dim row As DataRow = PTOptionQuantGridView.GetDataRow(e.RowHandle)

        If e.Column.FieldName = "SpotTrend" Then
            If Not row("SpotTrendIcon") Is Nothing AndAlso Not String.IsNullOrEmpty(row("SpotTrendIcon").ToString()) Then
                e.DisplayText = "<html><body><table border=0 cellpadding=0 cellspacing=0><tr>" &
                                "<td nowrap valign='middle' align='right' width=1 style='text-align: right; color: " & colorToHex(e.Appearance.ForeColor) & ";'>&nbsp;" & e.DisplayText.Replace(" ", "&nbsp;") & "&nbsp;</td>" &
                                "<td valign='middle' align='left' width=1><img src='file:///" + row("SpotTrendIcon").ToString() + "'></td>" &
                                "</tr></table></div></body></html>"
            Else
                Return
            End If
        ElseIf e.Column.FieldName = "OptionTrend" Then
            If Not row("OptionVIIcon") Is Nothing AndAlso Not String.IsNullOrEmpty(row("OptionVIIcon").ToString()) Then
                e.DisplayText = "<html><body><table border=0 cellpadding=0 cellspacing=0><tr>" &
                                "<td nowrap valign='middle' align='right' width=1 style='text-align: right; color: " & colorToHex(e.Appearance.ForeColor) & ";'>&nbsp;" & row("OptionVI").ToString().Replace(" ", "&nbsp;") & "&nbsp;</td>" &
                                "<td valign='middle' align='left' width=1><img src='file:///" + row("OptionVIIcon").ToString() + "'></td>" &
                                "<td valign='middle' align='left' width=1 style='color: " & colorToHex(e.Appearance.ForeColor) & ";'>&nbsp;" & row("OptionVIText").ToString() & "</td>" &
                                "</tr></table></div></body></html>"
            Else
                Return
            End If
        ElseIf e.Column.FieldName = "SpotTrade" OrElse e.Column.FieldName = "OptionTrade" Then

            ' Tradeable trade cells get their background filled. Then either a button with the
            ' cell text is drawn, when the user may trade that instrument, or a "not applicable"
            ' string is drawn instead. Handled stops the grid from painting over it. Non-tradeable
            ' trade cells return early and are painted by the grid as usual.
            If (e.Column.FieldName = "SpotTrade" AndAlso Not row("SpotTradeable") Is Nothing AndAlso Not row("SpotTradeable").ToString() = "no") OrElse
               (e.Column.FieldName = "OptionTrade" AndAlso Not row("OptionTradeable") Is Nothing AndAlso Not row("OptionTradeable").ToString() = "no") Then
                e.Appearance.FillRectangle(e.Cache, e.Bounds)

                If (e.Column.FieldName = "SpotTrade" AndAlso CanTradeInstrument(BridgeTraderInterfaces.BridgeTraderTxnTypes.btTxnCash)) OrElse
                       (e.Column.FieldName = "OptionTrade" AndAlso CanTradeInstrument(BridgeTraderInterfaces.BridgeTraderTxnTypes.btTxnOptions)) Then

                    PTOptionQuantGridView.DrawButton(editButton, e.Cache, e.Bounds, PTOptionQuantGrid.LookAndFeel.ActiveLookAndFeel.ActiveStyle, e.Appearance, PTOptionQuantGridView.GetObjectState(e.RowHandle, e.Column.FieldName), e.DisplayText)

                Else
                    e.Appearance.DrawString(e.Cache, mStrings.GetValue("lbl.no.applicable"), e.Bounds)
                End If

                e.Handled = True
            End If
            Return

        End If
    End Sub

    ''' <summary>
    ''' Only a user of trader type can trade. Cash needs the cash permission, and options need the
    ''' options permission. Any other order type or person type gives False.
    ''' </summary>
    Private Function CanTradeInstrument(ByVal orderType As BridgeTraderInterfaces.BridgeTraderTxnTypes) As Boolean
        If Main.ptApplication.bridgeTrader.PersonType = BridgeTraderInterfaces.BridgeTraderPersonTypes.btPersonTrader Then
            If orderType = BridgeTraderInterfaces.BridgeTraderTxnTypes.btTxnCash AndAlso Main.ptApplication.bridgeTrader.CanTradeCash Then Return True
            If orderType = BridgeTraderInterfaces.BridgeTraderTxnTypes.btTxnOptions AndAlso Main.ptApplication.bridgeTrader.CanTradeOptions Then Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Starts from the row's current six net and entry values, so the result is complete even when
    ''' nothing can be recomputed. Spot nets change only for a tradeable spot row, and option values
    ''' only for a tradeable option row. All of this needs a current price.
    ''' </summary>
    Private Function currentPrices(ByRef row As PTGridRow, ByRef cp As FxBPricesInterfaces.ICompanyPrices) As PTGridRow
        Dim resultRow As New PTGridRow
        resultRow.Add("OptionEntryPricePips", row("OptionEntryPricePips"))
        resultRow.Add("OptionEntryPriceNet", row("OptionEntryPriceNet"))


        resultRow.Add("OptionRiskNet", row("OptionRiskNet"))
        resultRow.Add("OptionTargetNet", row("OptionTargetNet"))
        resultRow.Add("SpotRiskNet", row("SpotRiskNet"))
        resultRow.Add("SpotTargetNet", row("SpotTargetNet"))
        If Not cp Is Nothing Then
            ' Sells use the bid, with sign -1; everything else uses the ask. The stored risk and
            ' target prices are parsed back from their formatted text. For example, a sell at bid
            ' 1.1000 with stop 1.1050 gives -1 × (1.1000 - 1.1050) = 0.0050, then price-formatted.
            If Not row("SpotTradeable").ToString = "no" Then

                Dim spotRiskPips As Double = 0
                Dim spotTargetPips As Double = 0
                Dim spotrate As Double = 0
                Dim buysellindicator As Integer = 1
                Double.TryParse(row("SpotRiskPips").ToString, spotRiskPips)
                Double.TryParse(row("SpotTargetPips").ToString, spotTargetPips)
                If row("SpotTradeable").ToString.ToLower.StartsWith("sell") Then
                    spotrate = cp.Prices.PriceData(PriceValueTypes.iBidPrice)
                    buysellindicator = -1
                Else
                    spotrate = cp.Prices.PriceData(PriceValueTypes.iAskPrice)
                    buysellindicator = 1
                End If
                resultRow("SpotRiskNet") = getPipsAsString(buysellindicator * (spotrate - spotRiskPips), cp.Prices.SymbolLongName)
                resultRow("SpotTargetNet") = getPipsAsString(buysellindicator * (spotrate - spotTargetPips), cp.Prices.SymbolLongName)

            End If

            'options
            If Not row("OptionTradeable").ToString = "no" Then

                ' Builds the suggested option orders at a size of 1 with errors suppressed, so a
                ' tick with no quote simply leaves the report values in place.
                Dim orders As BridgeTraderInterfaces.IOrdersIndependent = createIndependantOrders(1, "OptionTrade", row, True)
                Dim conversionRate As Double = Main.ptApplication.GetExchangeRate(cp.Prices.Symbol, Main.ptApplication.BaseCurrency, Main.ptApplication.GetServerTime, False)

                If Not orders Is Nothing AndAlso orders.Count > 0 Then

                    Dim optionATM As Double = 0
                    Dim optionRiskPips As Double = 0
                    Dim optionTargetPips As Double = 0

                    Double.TryParse(row("OptionRiskPips").ToString, optionRiskPips)
                    Double.TryParse(row("OptionTargetPips").ToString, optionTargetPips)

                    ' Sums the signed, formatted requested price of each leg: plus for buys, minus
                    ' for sells. This gives the strategy's net entry price.
                    For Each order As BridgeTraderInterfaces.IOrderOpen In orders
                        Dim buySellIndicator As Integer = -1

                        If order.BuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.btBuy Then
                            buySellIndicator = 1
                        End If

                        optionATM += buySellIndicator * Format.FormatPrice(order.RequestedPrice.GetValueOrDefault(), order.Symbol, False)
                    Next

                    ' One pip-price unit is worth contract size times the rate into the base
                    ' currency. For example, entry 0.0050, contract size 100000 and rate 1 give
                    ' net 500. A risk price of 0.0020 gives (0.0020 - 0.0050) × 100000 = -300,
                    ' shown as "(300)".
                    Dim targetValue As Double = Main.ptApplication.ContractSize(cp.Prices.SymbolLongName, Nothing) * conversionRate
                    resultRow("OptionEntryPricePips") = getPipsAsString(optionATM, cp.Prices.SymbolLongName)
                    resultRow("OptionEntryPriceNet") = getCashAmount(optionATM * targetValue)

                    resultRow("OptionRiskNet") = getCashAmount((optionRiskPips - optionATM) * targetValue)

                    resultRow("OptionTargetNet") = getCashAmount((optionTargetPips - optionATM) * targetValue)

                End If
            End If
        End If
        Return resultRow

    End Function


    ''' <summary>
    ''' Turns a row's suggestion into orders. For spot, it builds one limit GTC order at the side's
    ''' bid or ask. For options, "wait" gives an empty collection, the four single-leg names give
    ''' one order, and any other strategy gives one order per filled strike column. A missing price,
    ''' strike, expiration or quote returns Nothing, with a message unless errors are suppressed.
    ''' </summary>
    Private Function createIndependantOrders(ByVal defaultOrderSize As Integer, ByVal FieldName As String, ByRef row As PTGridRow, ByVal suppressErrors As Boolean) As BridgeTraderInterfaces.IOrdersIndependent

        Dim orders As BridgeTraderInterfaces.IOrdersIndependent = New COrdersIndependent
        Dim longSymbol As String = Models.Application.ApplicationModel.SymbolLongName(row("col.product").ToString())

        Select Case FieldName
            Case "SpotTrade"
                Dim currentPrice As ICompanyPrices = Models.Application.ApplicationModel.FxbRemoteCurrent.CompanyPrices(longSymbol)
                Dim buysell As BridgeTraderInterfaces.BridgeTraderBuyIndicator
                Dim rate As Double


                If Not currentPrice Is Nothing Then
                    ' Only a SpotTrade text starting with "sell" makes a sell at the bid. Any
                    ' other text buys at the ask.
                    If row("SpotTrade").ToString().ToLower.StartsWith("sell") Then
                        buysell = BridgeTraderInterfaces.BridgeTraderBuyIndicator.btSell
                        rate = currentPrice.Prices.PriceData(PriceValueTypes.iBidPrice)
                    Else
                        buysell = BridgeTraderInterfaces.BridgeTraderBuyIndicator.btBuy
                        rate = currentPrice.Prices.PriceData(PriceValueTypes.iAskPrice)
                    End If
                Else
                    If Not suppressErrors Then mMsgBox.ErrorMsg("error.price.unavailable.titlecase")
                    Return Nothing
                End If

                Dim order As BridgeTraderInterfaces.IOrderOpen = Models.Application.ApplicationModel.OrderBuilderInstance.GetOpenSpotOrder(buysell, BridgeTraderInterfaces.BridgeTraderOrderType.btLimitOrder, BridgeTraderInterfaces.BridgeTraderTimeInForce.btGTC, longSymbol, rate, defaultOrderSize, PTUser.currentUser.ID, -1.0)

                orders.Add(order)
            Case "OptionTrade"
                Dim strategy As String = row("OptionTrade").ToString().ToLower()
                If strategy.Contains("wait") Then Exit Select
                ' The strategy must match one of these four names exactly, after lower-casing.
                ' "long call" and "long put" buy, the "short" names sell, and "put" picks the put
                ' type.
                If strategy.Equals("long call") Or strategy.Equals("short call") Or strategy.Equals("long put") Or strategy.Equals("short put") Then
                    Dim OptionType As BridgeTraderInterfaces.BridgeTraderOptionType


                    Dim buysell As BridgeTraderInterfaces.BridgeTraderBuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.btBuy
                    If strategy.StartsWith("short") Then buysell = BridgeTraderInterfaces.BridgeTraderBuyIndicator.btSell

                    OptionType = BridgeTraderInterfaces.BridgeTraderOptionType.btOption_Call
                    If strategy.Contains("put") Then OptionType = BridgeTraderInterfaces.BridgeTraderOptionType.btOption_Put

                    Dim strike As Double = 0

                    Try
                        'get strike
                        Dim strStrike As String = ""
                        If strategy.Equals("long call") Then
                            strStrike = row("OptionCallBuy").ToString()
                        ElseIf strategy.Equals("short call") Then
                            strStrike = row("OptionCallSell").ToString()
                        ElseIf strategy.Equals("long put") Then
                            strStrike = row("OptionPutBuy").ToString()
                        ElseIf strategy.Equals("short put") Then
                            strStrike = row("OptionPutSell").ToString()
                        End If
                        strike = toDouble(strStrike)
                    Catch ex As Exception
                        If Not suppressErrors Then mMsgBox.ErrorMsg("error.invalid.strike")
                        Return Nothing
                    End Try

                    Dim expirationDate As Date
                    Try
                        ' Parses the month/day/year text written by updateRow. A parse failure is
                        ' turned into an exception, so the same catch reports the invalid
                        ' expiration.
                        If Not FxBPrices.modSharedFunctions.TryParseDateEnglish(row("OptionExpiration").ToString(), expirationDate) Then
                            Throw New Exception("invalid date format")
                        End If

                    Catch ex As Exception
                        If Not suppressErrors Then mMsgBox.ErrorMsg("invalid.expiration")
                        Return Nothing
                    End Try

                    Dim optionType2 As FxBPricesInterfaces.fxbOptionType = FxBPricesInterfaces.fxbOptionType.optionPut
                    If OptionType = BridgeTraderInterfaces.BridgeTraderOptionType.btOption_Call Then optionType2 = FxBPricesInterfaces.fxbOptionType.optionCall
                    Dim quote As FxBPricesInterfaces.IOptionQuote = Models.Application.ApplicationModel.FxbRemoteCurrent.GetOptionQuote(longSymbol, expirationDate, optionType2, strike)

                    ' Double.MinValue marks "no usable quote". It covers both a missing quote and
                    ' a quote whose price lookup throws. Buys use the ask and sells use the bid.
                    Dim rate As Double = Double.MinValue

                    If Not quote Is Nothing Then
                        Try
                            If buysell = BridgeTraderInterfaces.BridgeTraderBuyIndicator.btBuy Then
                                rate = quote.PriceData(PriceValueTypes.iAskPrice)
                            Else
                                rate = quote.PriceData(PriceValueTypes.iBidPrice)
                            End If
                        Catch ex As Exception
                            rate = Double.MinValue
                        End Try

                    End If


                    If rate = Double.MinValue Then
                        If Not suppressErrors Then mMsgBox.ErrorMsg("error.strategy.not.available.sentencecase")
                        Return Nothing
                    End If

                    Dim order As BridgeTraderInterfaces.IOrderOpen = Models.Orders.OrderBuilder.GetOpenOrderObject(buysell, BridgeTraderInterfaces.BridgeTraderOrderType.btLimitOrder, BridgeTraderInterfaces.BridgeTraderTimeInForce.btGTC, longSymbol, rate, defaultOrderSize, PTUser.currentUser.ID, strike, OptionType, expirationDate, -1.0, BridgeTraderInterfaces.BridgeTraderTimeInForce.btGTC, 0.0, BridgeTraderInterfaces.BridgeTraderTimeInForce.btGTC, 0.0, FxBPricesInterfaces.HedgeType.None)
                    orders.Add(order)
                Else
                    'Check if expiration is all months or only one month
                    Dim iNumMonths As Integer = 0
                    Dim dtExpirationDate As Date
                    Try
                        ' The expiration text is read with the English date parser, as in the
                        ' single-leg path. Text that cannot be read as a date throws here and is
                        ' reported as an invalid expiration.
                        If Not FxBPrices.modSharedFunctions.TryParseDateEnglish(row("OptionExpiration").ToString(), dtExpirationDate) Then
                            Throw New Exception("invalid date format")
                        End If
                        ' After a successful parse the month is 1 to 12, so the leg loop below
                        ' runs whenever the expiration is valid.
                        iNumMonths = dtExpirationDate.Month
                    Catch ex As Exception
                        If Not suppressErrors Then mMsgBox.ErrorMsg("invalid.expiration")
                        Return Nothing
                    End Try

                    If iNumMonths > 0 Then
                        ' Tries all four strike columns in a fixed order: long call, short call,
                        ' long put, short put. A column without numeric text adds no order.
                        For fx = 1 To 4
                            'this is a strategy of multiple options, need to make up orders from grid values
                            Dim order As BridgeTraderInterfaces.IOrderOpen = Nothing


                            Dim col As String = "OptionCallBuy"
                            Dim buysell As BridgeTraderInterfaces.BridgeTraderBuyIndicator = BridgeTraderInterfaces.BridgeTraderBuyIndicator.btBuy
                            Dim optionType As BridgeTraderInterfaces.BridgeTraderOptionType = BridgeTraderInterfaces.BridgeTraderOptionType.btOption_Call

                            Select Case fx
                                Case Is = 1 'long call
                                    col = "OptionCallBuy"
                                    buysell = BridgeTraderInterfaces.BridgeTraderBuyIndicator.btBuy
                                    optionType = BridgeTraderInterfaces.BridgeTraderOptionType.btOption_Call
                                Case Is = 2 'short call
                                    col = "OptionCallSell"
                                    buysell = BridgeTraderInterfaces.BridgeTraderBuyIndicator.btSell
                                    optionType = BridgeTraderInterfaces.BridgeTraderOptionType.btOption_Call
                                Case Is = 3 'long put
                                    col = "OptionPutBuy"
                                    buysell = BridgeTraderInterfaces.BridgeTraderBuyIndicator.btBuy
                                    optionType = BridgeTraderInterfaces.BridgeTraderOptionType.btOption_Put
                                Case Is = 4 'short put
                                    col = "OptionPutSell"
                                    buysell = BridgeTraderInterfaces.BridgeTraderBuyIndicator.btSell
                                    optionType = BridgeTraderInterfaces.BridgeTraderOptionType.btOption_Put
                            End Select

                            Dim dblStrike As String = row(col).ToString()
                            If Not String.IsNullOrEmpty(dblStrike) AndAlso IsNumeric(dblStrike) Then 'create order
                                Dim strike As Double = 0
                                Double.TryParse(dblStrike, strike)
                                'Now get rate
                                Dim OptionType2 As FxBPricesInterfaces.fxbOptionType = FxBPricesInterfaces.fxbOptionType.optionPut
                                If optionType = BridgeTraderInterfaces.BridgeTraderOptionType.btOption_Call Then OptionType2 = FxBPricesInterfaces.fxbOptionType.optionCall
                                Dim quote As FxBPricesInterfaces.IOptionQuote = Models.Application.ApplicationModel.FxbRemoteCurrent.GetOptionQuote(longSymbol, dtExpirationDate, OptionType2, strike)

                                Dim rate As Double = Double.MinValue

                                ' The ask is read first only to check the quote. One missing quote
                                ' aborts the whole strategy with Nothing, even if earlier legs
                                ' were built.
                                If Not quote Is Nothing Then 'there is a value
                                    Try
                                        rate = quote.PriceData(PriceValueTypes.iAskPrice)
                                    Catch ex As Exception
                                        rate = Double.MinValue
                                    End Try
                                End If

                                If rate = Double.MinValue Then 'cant place a trade is rate is not valid
                                    If Not suppressErrors Then mMsgBox.ErrorMsg("error.strategy.not.available.sentencecase")
                                    Return Nothing
                                End If

                                ' A sell leg replaces the ask with the bid. The quote is known to
                                ' exist here, because the ask check above passed.
                                If buysell = BridgeTraderInterfaces.BridgeTraderBuyIndicator.btSell Then rate = quote.PriceData(PriceValueTypes.iBidPrice)

                                order = Models.Orders.OrderBuilder.GetOpenOrderObject(buysell, BridgeTraderInterfaces.BridgeTraderOrderType.btLimitOrder, BridgeTraderInterfaces.BridgeTraderTimeInForce.btGTC, longSymbol, rate, defaultOrderSize, PTUser.currentUser.ID, strike, optionType, dtExpirationDate, -1.0, BridgeTraderInterfaces.BridgeTraderTimeInForce.btGTC, 0.0, BridgeTraderInterfaces.BridgeTraderTimeInForce.btGTC, 0.0, FxBPricesInterfaces.HedgeType.None)

                            End If
                            If Not order Is Nothing Then
                                orders.Add(order)
                            End If
                        Next
                    End If
                End If
        End Select

        Return orders
    End Function

    ''' <summary>
    ''' Reacts only to a click inside a trade cell that the draw handler shows as a button:
    ''' tradeable and allowed by CanTradeInstrument. The other trade cells and all other columns are
    ''' ignored.
    ''' </summary>
    Private Sub PTOptionQuantGridView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PTOptionQuantGridView.MouseUp
        Dim hitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView).CalcHitInfo(New Point(e.X, e.Y))
        Dim row As DataRow = PTOptionQuantGridView.GetDataRow(hitInfo.RowHandle)

        If hitInfo.InRowCell AndAlso Not hitInfo.Column Is Nothing AndAlso Not row Is Nothing AndAlso
            ((hitInfo.Column.FieldName = "OptionTrade" AndAlso CanTradeInstrument(BridgeTraderInterfaces.BridgeTraderTxnTypes.btTxnOptions) AndAlso Not row("OptionTradeable") Is Nothing AndAlso Not row("OptionTradeable").ToString() = "no") OrElse
            (hitInfo.Column.FieldName = "SpotTrade" AndAlso CanTradeInstrument(BridgeTraderInterfaces.BridgeTraderTxnTypes.btTxnCash) AndAlso Not row("SpotTradeable") Is Nothing AndAlso Not row("SpotTradeable").ToString() = "no")) Then

            ' Copies the grid's data row into a PTGridRow, so the same order builder serves both
            ' clicks and the price path.
            Dim r As New PTGridRow
            For Each dc As DataColumn In row.Table.Columns
                r(dc.ColumnName) = row(dc.ColumnName)
            Next

            ' Uses the application's default lot size and shows errors, unlike the suppressed call
            ' in currentPrices.
            Dim orders As BridgeTraderInterfaces.IOrdersIndependent = createIndependantOrders(Main.ptApplication.GetDefaultLotSize, hitInfo.Column.FieldName, r, False)

            Dim orderType As String = ""
            If hitInfo.Column.FieldName = "SpotTrade" Then
                orderType = mStrings.GetValue("col.spot")
            Else
                ' The window gets a label: the spot caption for spot trades, the strategy text for
                ' option trades.
                orderType = row("OptionTrade").ToString
            End If

            ' The order result window opens only when at least one order was built. It is owned by
            ' this form and centred on screen.
            If Not orders Is Nothing AndAlso orders.Count > 0 Then
                Dim frmOrderResult As PTFormOrderResult = New PTFormOrderResult(False, False, orders, True, ptOrder.orderMethods.optionquantfx, orderType)
                If Not frmOrderResult Is Nothing Then
                    frmOrderResult.Owner = Me
                    frmOrderResult.StartPosition = FormStartPosition.CenterScreen
                    frmOrderResult.Show()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Passing a fixed early date, together with the empty grid, forces the first load. The grid is
    ''' then initialised and its columns fitted to the loaded content.
    ''' </summary>
    Private Sub PTFormOptionQuant_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        RefreshGrid(New DateTime(2000, 1, 1))
        PTOptionQuantGrid.ForceInitialize()
        PTOptionQuantGridView.BestFitColumns()
    End Sub
End Class
End Namespace
