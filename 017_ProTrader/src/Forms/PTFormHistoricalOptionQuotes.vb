' Shows option quotes for the symbol in the grid's first row at a date the user picks. On load,
' the form limits the date picker, moves the grid and bottom panel into the cash-and-options
' panel, disables trading and marks the data as historical, and only then runs the base load.
' UpdateGrid reads the symbol and date on the UI thread and queues GetHistoricPrice on the thread
' pool. The result is passed back with BeginInvoke to ApplyHistoricPrice, which fills the rows,
' stores the current prices, rebuilds the expiry tabs and updates the option data. The wait cursor
' set in UpdateGrid stays on until ApplyHistoricPrice finishes. The live-update hooks do nothing,
' so data changes only on explicit refreshes.
Imports System.Threading
Imports System.Windows.Forms
Imports FxBPricesInterfaces
Imports ProTrader.Controls
Imports ProTrader.Controls.PTGridDEView

Namespace Forms
#If _PRICING_SERVICE_ <> "ws" Then
Public Class PTFormHistoricalOptionQuotes
    Inherits PTFormOptionQuotes
    Protected Overrides ReadOnly Property mIncludeDateInTimeColumn() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)

        MyBase.New(LoadedByWorkspace, dockableWindow)

        InitializeComponent()

    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Return mStrings.GetValue("title.historic.option.quotes")
        End Get
    End Property

    Protected Overrides Sub OnLoadCore()
        ButtonUpdate.Text = mStrings.GetValue("button.update")
        DateTimePicker.CustomFormat = mStrings.GetValue("other.format.date.and.time.picker")
        DateTimePicker.MinDate = Main.Main.ptApplication.DatePricesBegan
        ' MaxDate is set before Value because DateTimePicker rejects a Value outside
        ' MinDate..MaxDate.
        DateTimePicker.MaxDate = Main.Main.ptApplication.GetServerTime
        DateTimePicker.Value = DateTimePicker.MaxDate
        RepositionControls()
        Me.Refresh()
        ' Both flags are set before MyBase.OnLoadCore runs, so they are already in place during
        ' the base load.
        MyBase.mTradingIsAllowed = False
        MyBase.mIsHistoricalData = True
        MyBase.OnLoadCore()
    End Sub
    Public Overrides Sub OnWorkspaceLoad()
        MyBase.OnWorkspaceLoad()
        ' After a workspace is restored, the grid is shown and refetched, so the restored symbol
        ' gets prices for the picked date.
        Me.PTQuoteGrid.Visible = True
        Me.UpdateGrid(False)
    End Sub
    Private Sub RepositionControls()
        ' Adding the grid and PanelBottom here moves them out of their current parent, because a
        ' control has only one parent.
        PanelCashAndOptions.Controls.Add(Me.PTQuoteGrid)
        PanelCashAndOptions.Controls.Add(Me.PanelBottom)
        PanelTop.Dock = DockStyle.Top
        PanelCashAndOptions.Dock = DockStyle.Fill
        Me.PTQuoteGrid.Dock = DockStyle.Top
        ' Docking is laid out in z-order. Bringing PanelBottom to the front before giving it Fill
        ' makes it take the space left below the top-docked grid.
        PanelBottom.BringToFront()
        PanelBottom.Dock = DockStyle.Fill


    End Sub

    Private Sub ButtonUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click
        UpdateGrid(False)
    End Sub
    Protected Overrides Function GetRequestedDate() As Date
        Return DateTimePicker.Value
    End Function

    Private Sub PtGridProduct_OnComboValueChanged(ByVal sender As Object, ByVal e As PTGridDEView.SymbolComboEventArgs) Handles PTQuoteGridView.SymbolComboValueChanged
        Try
            ' Changing the symbol clears the grid and relabels the selected expiry tab. It also
            ' drops the cached prices, so nothing from the old symbol is used until the new fetch
            ' completes.
            Me.Cursor = Cursors.WaitCursor

            'clear grid and selected expiries
            ClearGrid()

            'set tab name
            If TabControlExpiries.SelectedTabPageIndex >= 0 Then
                Dim expiry As Models.Application.ExpiryDisplay
                expiry = GetSelectedListItem().valueObject
                TabControlExpiries.TabPages(TabControlExpiries.SelectedTabPageIndex).Text = expiry.detailString
            End If

            mCurrentPrice = Nothing
            mCurrentCompanyPrices = Nothing
            NotifyWorkspaceChanged()
            SetWindowTitle()
            UpdateGrid(True)

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Protected Overrides Function GetExchangeRateDate() As Date
        Return DateTimePicker.Value
    End Function
    Public Overrides Sub UpdateLanguage()
        ButtonUpdate.Text = mStrings.GetValue("button.update")
        DateTimePicker.CustomFormat = mStrings.GetValue("other.format.date.and.time.picker")
        UpdateGrid(True)
        MyBase.UpdateLanguage()
    End Sub

    Private Sub UpdateGrid(ByVal forceBestFit As Boolean)
        Try
            Me.Cursor = Cursors.WaitCursor

            ' Only row 0 is used. If the grid is empty or that row has no symbol, focus returns to
            ' the grid and nothing is fetched, so the cursor has to be reset here.
            If PTQuoteGridView.DataRowCount = 0 OrElse _
               PTQuoteGridView.GetRowCellValue(0, "col.cross.rate").ToString = "" Then
                Me.Cursor = Cursors.Default
                PTQuoteGrid.Focus()
                Exit Sub
            End If

            Dim shortName As String
            shortName = Models.Application.ApplicationModel.SymbolShortName(PTQuoteGridView.GetRowCellDisplayText(0, "col.cross.rate"))

            'Get the historic price in a separate thread (thus avoid freezing the form)
            ThreadPool.QueueUserWorkItem(AddressOf GetHistoricPrice, New Object() {forceBestFit, shortName, DateTimePicker.Value})

        Catch ex As Exception
            ' The cursor is reset here only when queuing fails. Otherwise, ApplyHistoricPrice
            ' resets it.
            Me.Cursor = Cursors.Default
            mMsgBox.ErrorMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. A fetch error is caught and carried back instead of being
    ''' thrown, because an unhandled exception on a pool thread ends the process.
    ''' </summary>
    Private Sub GetHistoricPrice(ByVal state As Object)
        ' state holds forceBestFit, the symbol short name and the picked date, read on the UI thread.
        Dim args As Object() = CType(state, Object())
        Dim forceBestFit As Boolean = CType(args(0), Boolean)
        Dim companyPrice As FxBPricesInterfaces.ICompanyPrices = Nothing
        Dim fetchError As Exception = Nothing
        Try
            'only the selected price for Historic prices (data is not changing outside this form)
            companyPrice = Main.Main.ptApplication.GetHistoricPrice(CStr(args(1)), CType(args(2), Date))
        Catch ex As Exception
            fetchError = ex
        End Try
        Try
            ' BeginInvoke queues the UI update on the form's thread without making this worker
            ' wait. It throws InvalidOperationException when the form's handle no longer exists.
            Me.BeginInvoke(New Action(Of FxBPricesInterfaces.ICompanyPrices, Boolean, Exception)(AddressOf ApplyHistoricPrice), companyPrice, forceBestFit, fetchError)
        Catch ex As InvalidOperationException
            ' The form is closed; there is nothing left to show.
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. A fetch error is reported, and a missing price clears the grid. The
    ''' order of steps matters: mCurrentPrice must be set before UpdateData reads its
    ''' SymbolLongName. Finally always restores the cursor that UpdateGrid set to wait.
    ''' </summary>
    Private Sub ApplyHistoricPrice(ByVal companyPrice As FxBPricesInterfaces.ICompanyPrices, ByVal forceBestFit As Boolean, ByVal fetchError As Exception)
        Try
            If fetchError IsNot Nothing Then
                mMsgBox.ErrorMsg(fetchError)
                Exit Sub
            End If

            If companyPrice Is Nothing Then
                ClearGrid()
                Exit Sub
            End If

            UpdateRowsWithPrice(companyPrice)

            mCurrentPrice = companyPrice.Prices
            mCurrentCompanyPrices = companyPrice

            'save the OptionInfo for each expiry
            CreateTabPages(Nothing)

            UpdateData(mCurrentPrice.SymbolLongName, mCurrentCompanyPrices, False, forceBestFit)

        Catch ex As Exception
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
