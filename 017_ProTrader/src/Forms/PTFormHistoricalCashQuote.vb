' Shows cash quotes as they stood at a date and time the user picks, instead of live prices. On
' load, the form turns off the timer and limits the date picker to the range from when prices
' began to the current server time. It places the grid under the top panel and adds one empty row
' for the user to choose a symbol. The Update button, a symbol change and a language change all go
' through UpdateGrid, which fetches the historic price of each row's symbol at the picked date.
' The live-update hooks are overridden to do nothing, so the grid changes only on these explicit
' refreshes.
Imports System.Windows.Forms
Imports FxBPricesInterfaces
Imports ProTrader.Controls
Imports ProTrader.Controls.PTGridDEView
Imports ProTrader.Forms.PTCashQuoteUtils

Namespace Forms
#If _PRICING_SERVICE_ <> "ws" Then
Public Class PTFormHistoricalCashQuote
    Inherits PTFormCashQuoteGrid
    Protected Overrides ReadOnly Property mIncludeDateInTimeColumn() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, False)
        InitializeComponent()
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.historic.cash.quotes")
        End Get

    End Property

    Protected Overrides Sub OnLoadCore()
        ' The timer is switched off on load, so Timer_Tick does not run on its own. When the timer
        ' is enabled elsewhere, it fires a single refresh, because the tick handler turns the
        ' timer off again.
        Timer.Enabled = False
        ButtonUpdate.Text = mStrings.GetValue("button.update")
        DateTimePicker.CustomFormat = mStrings.GetValue("other.format.date.and.time.picker")
        DateTimePicker.MinDate = Main.Main.ptApplication.DatePricesBegan
        ' MaxDate is set before Value because DateTimePicker rejects a Value outside
        ' MinDate..MaxDate. The picker therefore opens on the current server time.
        DateTimePicker.MaxDate = Main.Main.ptApplication.GetServerTime
        DateTimePicker.Value = DateTimePicker.MaxDate
        ' The grid is laid out by hand below PanelTop. For example, with a client height of 500
        ' and PanelTop at Top 0 with height 40, the grid gets Top 40 and Height 460. The four
        ' anchors then keep it stretched when the form is resized.
        Me.PTQuoteGrid.Dock = DockStyle.None
        Me.PTQuoteGrid.Width = Me.ClientSize.Width
        Me.PTQuoteGrid.Height = Me.ClientSize.Height - Me.PanelTop.Height
        Me.PTQuoteGrid.Top = Me.PanelTop.Top + Me.PanelTop.Height
        Me.PTQuoteGrid.Left = Me.PanelTop.Left
        Me.PTQuoteGrid.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        MyBase.mIsHistoricalData = True

        PTQuoteGridView.ContextMenuCreateAddRowItem()
        PTQuoteGridView.ContextMenuCreateDeleteRowItem()
        ' The grid starts with one blank row, which is where the user picks the first symbol.
        PTQuoteGridView.AddNewRow()
    End Sub

    Private Sub ButtonUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        UpdateGrid(False)
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
        Timer.Enabled = False
        ButtonUpdate_Click(sender, e)
        ButtonUpdate.Enabled = True
    End Sub

    ''' <summary>
    ''' A symbol change clears the data of the changed row. The row is identified by a PTGridRow
    ''' that holds only the new symbol under col.cross.rate. Then every row is refetched with
    ''' best-fit column widths.
    ''' </summary>
    Private Sub PtGrid_OnComboValueChanged(ByVal sender As Object, ByVal e As PTGridDEView.SymbolComboEventArgs) Handles PTQuoteGridView.SymbolComboValueChanged
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim newData As PTGridRow

            newData = New PTGridRow
            newData("col.cross.rate") = e.NewSymbol
            PTQuoteGridView.ClearColumnData(newData)

            UpdateGrid(True)
            NotifyWorkspaceChanged()
        Catch ex As Exception
            ' The cursor is reset before the error dialog appears, so the wait cursor is not shown
            ' while the user reads the message. Finally resets it again on the normal path.
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Exchange-rate conversion uses the picked historic date, not the current time.
    ''' </summary>
    Protected Overrides Function GetExchangeRateDate() As Date
        Return DateTimePicker.Value
    End Function
    Public Overrides Sub UpdateLanguage()
        ButtonUpdate.Text = mStrings.GetValue("button.update")
        DateTimePicker.CustomFormat = mStrings.GetValue("other.format.date.and.time.picker")
        ' The grid is refreshed and best-fitted before the base language update, because the new
        ' captions and date format can change column widths.
        UpdateGrid(True)
        MyBase.UpdateLanguage()
    End Sub


    ''' <summary>
    ''' Each data row is handled separately. A row whose symbol has an empty short name is skipped
    ''' and left as it is. A symbol with no historic price at the picked date has its row's data
    ''' cleared. An exception in any row stops the loop and shows a message.
    ''' </summary>
    Private Sub UpdateGrid(ByVal forceBestFit As Boolean)
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim i As Integer
            Dim rowSymbol As String
            Dim rowData As PTGridRow
            Dim companyPrices As FxBPricesInterfaces.ICompanyPrices
            Dim shortName As String

            For i = 0 To PTQuoteGridView.DataRowCount - 1
                rowSymbol = PTQuoteGridView.GetRowCellDisplayText(i, "col.cross.rate")
                shortName = Models.Application.ApplicationModel.SymbolShortName(rowSymbol)
                If shortName <> "" Then
                    'get historic price for this symbol
                    companyPrices = Main.Main.ptApplication.GetHistoricPrice(shortName, DateTimePicker.Value)
                    If companyPrices IsNot Nothing Then
                        ' Only the fetched prices are passed, not the row index, so the inherited
                        ' UpdateRowsWithPrice decides which rows they fill.
                        UpdateRowsWithPrice(companyPrices)
                    Else
                        rowData = New PTGridRow
                        rowData.Add("col.cross.rate", rowSymbol)
                        PTQuoteGridView.ClearColumnData(rowData)
                    End If
                End If
            Next
            If forceBestFit = True Then
                PTQuoteGridView.BestFitColumns()
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Returning False keeps incoming live prices away from this form.
    ''' </summary>
    Protected Overrides Function HasSymbolForUpdate(ByVal Symbol As FxBPricesInterfaces.ISymbol) As Boolean
        'Since it has only 1 value time, data will not be changed
        Return False
    End Function

    Protected Overrides Sub OnFormUpdatePriceCore(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices)
        'Since it has only 1 value time, data will not be changed
    End Sub

End Class
#End If
End Namespace
