' Base form for quote windows: it receives price updates from the application object, filters
' them, and hands each accepted update to a thread-pool worker that calls the subclass's
' OnFormUpdatePriceCore. A lock-guarded per-symbol dictionary allows at most one update per symbol
' long name in flight, and updates that arrive while one is pending are dropped, not queued.
' Handlers are attached in the constructor and detached in OnFormClosing. When enabled,
' configuration and settings events are posted to the UI thread into PriceConfigChange. Helper
' methods move exception alerts and form resets onto the UI thread.
Option Strict Off
Option Explicit On

Imports ProTrader.Base
Imports ProTrader.Config
Imports MIBEVANPricesInterfaces.Constants
Imports MibeVanPricesInterfaces
Imports Telerik.WinControls
Imports System.Threading

Namespace Forms

Partial Public MustInherit Class PTFormPrices
    Inherits ProTrader.Forms.PTForm

    ''' <summary>
    ''' The configuration and settings handlers are attached only when handleConfigurationEvents is
    ''' True; the flag is kept in mHandleConfigurationEvents so OnFormClosing removes exactly the
    ''' same set.
    ''' </summary>
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, Optional ByVal handleConfigurationEvents As Boolean = False)
        MyBase.New(LoadedByWorkspace, dockableWindow)

        Category = workspace.FxbCategory.Quote

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        mHandleConfigurationEvents = handleConfigurationEvents

        If mHandleConfigurationEvents AndAlso Main.ptApplication IsNot Nothing Then
            AddHandler Main.ptApplication.OnConfigurationUpdate, AddressOf OnConfigurationUpdate
            AddHandler Main.ptApplication.OnApplicationUpdateSettings, AddressOf OnPricesSettingsUpdate
        End If

        ' Registered regardless of handleConfigurationEvents and removed in OnFormClosing.
        If Main.ptApplication IsNot Nothing Then AddHandler Main.ptApplication.OnApplicationUpdatePrice, AddressOf FormUpdatePrice

    End Sub

    Public Sub New()

        Me.New(False, False)

    End Sub

    Public Sub New(dockableWindow As Boolean)

        Me.New(False, dockableWindow)

    End Sub


#Region " Prices "
    Private m_symbolLock As Object = New Object
    ''' <summary>
    ''' Keys are SymbolLongName values whose worker is queued or running; presence alone marks a
    ''' symbol busy, and the Boolean value is never read.
    ''' </summary>
    Private m_updatingSymbol As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)
    Private ReadOnly mHandleConfigurationEvents As Boolean

    Protected MustOverride Sub OnFormUpdatePriceCore(ByVal companyPrice As MibeVanPricesInterfaces.ICompanyPrices)


    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)

        MyBase.OnFormClosing(e)
        ' A cancelled close leaves the form open, so its handlers must stay attached.
        If e.Cancel Then Return
        If Main.ptApplication IsNot Nothing Then RemoveHandler Main.ptApplication.OnApplicationUpdatePrice, AddressOf FormUpdatePrice
        If mHandleConfigurationEvents AndAlso Main.ptApplication IsNot Nothing Then
            RemoveHandler Main.ptApplication.OnConfigurationUpdate, AddressOf OnConfigurationUpdate
            RemoveHandler Main.ptApplication.OnApplicationUpdateSettings, AddressOf OnPricesSettingsUpdate
        End If
    End Sub

    ''' <summary>
    ''' Subclasses override this to receive updates while hidden; the default False makes
    ''' FormUpdatePrice skip hidden forms.
    ''' </summary>
    Protected Overridable Function UpdatePriceWhenNotVisible() As Boolean

        Return False

    End Function


    'Update Prices to Form, this is called on pricing update event
    Private Sub FormUpdatePrice(ByRef CP As ICompanyPrices)
        ' If any of these guards fails, the update is discarded silently and is not replayed
        ' later.
        If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return
        If mClosing Then Return
        If Not Main.ptApplication.running Then Return
        If Not mShown Then Return

        If Not Me.Visible AndAlso Not UpdatePriceWhenNotVisible() Then Return

        If CP IsNot Nothing AndAlso CP.Symbol IsNot Nothing Then
            Try

                If HasSymbolForUpdate(CP.Symbol) Then
                    SyncLock m_symbolLock
                        ' Checking and marking inside the lock stops two concurrent events for one
                        ' symbol from both queuing a worker; if EURUSD is pending, a second EURUSD
                        ' update is discarded while a GBPUSD update still queues.
                        If Not m_updatingSymbol.ContainsKey(CP.Symbol.SymbolLongName) Then
                            m_updatingSymbol(CP.Symbol.SymbolLongName) = True
                            ThreadPool.QueueUserWorkItem(AddressOf Me.OnFormUpdatePrice_cb, CP)
                        End If
                    End SyncLock
                End If

            Catch ex As Exception
                mMsgBox.LogErrorMsg("PriceUpdate", ex)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' This runs on a thread-pool thread, so overrides of OnFormUpdatePriceCore execute off the UI
    ''' thread and must marshal any control changes themselves.
    ''' </summary>
    Private Sub OnFormUpdatePrice_cb(state As Object)

        Dim CP As ICompanyPrices = DirectCast(state, ICompanyPrices)

        If CP IsNot Nothing AndAlso CP.Symbol IsNot Nothing Then

            Try
                OnFormUpdatePriceCore(CP)
            Catch ex As Exception
                mMsgBox.LogErrorMsg("PriceUpdate", ex)
            End Try

            ' This removal must run even when the override throws, which is why the exception
            ' above is caught. Otherwise the symbol would stay marked and never update again.
            SyncLock m_symbolLock
                m_updatingSymbol.Remove(CP.Symbol.SymbolLongName)
            End SyncLock

        End If

    End Sub

    ''' <summary>
    ''' Synchronous path for subclasses: it calls the override on the caller's thread, bypasses the
    ''' per-symbol guard, and logs failures as debug messages.
    ''' </summary>
    Protected Sub OnFormUpdatePrice(companyPrice As MibeVanPricesInterfaces.ICompanyPrices)
        Try
            OnFormUpdatePriceCore(companyPrice)
        Catch ex As Exception
            mMsgBox.DebugMsg(ex, String.Format("{0}.OnFormUpdatePrice", Me.GetType().Name))
        End Try
    End Sub

    ''' <summary>
    ''' Long-running overrides can poll this to stop early; it checks only the closing flag and the
    ''' application state, not visibility or disposal.
    ''' </summary>
    Protected Function CanContinuePriceUpdate() As Boolean

        If mClosing Then Return False
        If Not Main.ptApplication.running Then Return False

        Return True

    End Function


    Protected MustOverride Function HasSymbolForUpdate(Symbol As ISymbol) As Boolean

    ''' <summary>
    ''' Settings changes for symbols this form does not track are ignored.
    ''' </summary>
    Private Sub OnPricesSettingsUpdate(ByRef CP As ICompanyPrices)

        If Not HasSymbolForUpdate(CP.Symbol) Then Return
        HandleConfigurationUpdate(String.Format("OnPricesSettingsUpdate({0})", CP.Prices.Symbol))

    End Sub


    Private Sub OnConfigurationUpdate()

        HandleConfigurationUpdate("OnConfigurationUpdate")

    End Sub


    Private Sub HandleConfigurationUpdate(comment As String)

        ' Both configuration paths meet here; BeginInvoke needs a live window handle, hence this
        ' check.
        If Not Me.IsHandleCreated OrElse Me.IsDisposed Then Return

        Models.Application.ApplicationModel.Logger.WriteToLog(String.Format("{0}_{1}", Me.Name, comment), EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.DEBUG)

        ' BeginInvoke posts PriceConfigChange to the UI thread without blocking the thread that
        ' raised the event.
        Me.BeginInvoke(New MethodInvoker(AddressOf PriceConfigChange))
    End Sub


    ''' <summary>
    ''' Empty hook that runs on the UI thread after a configuration or settings change.
    ''' </summary>
    Protected Overridable Sub PriceConfigChange()
    End Sub


    ''' <summary>
    ''' Called from a worker thread, this re-enters itself synchronously on the UI thread through
    ''' the top-level control, or the form if there is none; on the UI thread, a WebException with
    ''' Timeout status maps to "error.server.is.not.responding" and anything else to
    ''' "error.technical.difficulties".
    ''' </summary>
    Protected Sub AlertException(exCaught As System.Exception)

        If Me.IsHandleCreated AndAlso Me.InvokeRequired Then

            If Me.TopLevelControl IsNot Nothing Then

                Me.TopLevelControl.Invoke(New Action(Of Exception)(AddressOf AlertException), New Object() {exCaught})

            Else

                Me.Invoke(New Action(Of Exception)(AddressOf AlertException), New Object() {exCaught})

            End If

        Else

            Dim statusToken As String = "error.technical.difficulties"

            If TypeOf exCaught Is System.Net.WebException AndAlso CType(exCaught, System.Net.WebException).Status = System.Net.WebExceptionStatus.Timeout Then

                statusToken = "error.server.is.not.responding"

            End If

            AlertExceptionUI(statusToken, exCaught)

        End If

    End Sub


    ''' <summary>
    ''' The default ignores statusToken and shows a message box only for non-web exceptions;
    ''' overrides can use the token.
    ''' </summary>
    Protected Overridable Sub AlertExceptionUI(statusToken As String, exCaught As System.Exception)

        If TypeOf exCaught IsNot System.Net.WebException Then
            'Do not display message box, only in case: Server is not Responding
            mMsgBox.ErrorMsg(exCaught)
        End If

    End Sub


    ''' <summary>
    ''' Uses the same marshalling as AlertException; Invoke blocks the calling thread until
    ''' ResetFormUI finishes on the UI thread.
    ''' </summary>
    Protected Sub ResetForm()

        If (Me.IsHandleCreated AndAlso Me.InvokeRequired) Then

            If Me.TopLevelControl IsNot Nothing Then

                Me.TopLevelControl.Invoke(New MethodInvoker(AddressOf ResetFormUI))

            Else

                Me.Invoke(New MethodInvoker(AddressOf ResetFormUI))

            End If

        Else

            ResetFormUI()

        End If

    End Sub

#End Region


End Class
End Namespace
