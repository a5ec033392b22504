' Workspace records for the option map, option quote, option quote sheet, option quant, order,
' order ticket, reports and trader chat windows, each a PTWorkspaceWindow subclass that carries
' window-specific state between a live form and the saved workspace. SetFrom reads that state off
' a form, and CopyToCore writes it back when a form is restored. IsEqual, where it is overridden,
' tells whether the form still matches the record. Every CopyToCore, SetFrom and IsEqual override
' calls the base implementation first, so the shared window state is handled before the
' form-specific fields. Each method casts the Form argument to one concrete form class, so a form
' of another class fails at that cast.
Imports System.Windows.Forms
Imports MelneVioInterfaces

Namespace workspace
Public Class PTWorkspaceWinOptionMap
    Inherits workspace.PTWorkspaceWindow

    ''' <summary>
    ''' Product shown by the option map; SetFrom captures it and CopyToCore hands it to
    ''' InitializeForm.
    ''' </summary>
    Public product As String

    Protected Overrides Sub CopyToCore(ByVal target As Form)

        MyBase.CopyToCore(target)
        Dim pTarget As Forms.PTFormOptionMap = target
        ' The operation type is not saved: it is read from Main each time the form is restored,
        ' while the product comes from the record.
        pTarget.InitializeForm(Main.GetUserOperationType(), Me.product)

    End Sub

    Public Overrides Sub SetFrom(ByRef source As Form)

        MyBase.SetFrom(source)
        Dim pSource As Forms.PTFormOptionMap = source
        Me.product = pSource.Product

    End Sub

    ''' <summary>
    ''' Reports the window as enabled exactly when the application's ShowOptionMap setting is on.
    ''' </summary>
    Public Overrides ReadOnly Property IsWindowEnabled As Boolean
        Get
            Return Main.ptApplication.ShowOptionMap
        End Get
    End Property

End Class
Public Class PTWorkspaceWinOptionQuotes
    Inherits PTWorkspaceWinCashQuoteExp

    ''' <summary>
    ''' True when the puts radio button was checked; calls is restored as its opposite, so exactly
    ''' one of the two ends up checked.
    ''' </summary>
    Public puts As Boolean
    ''' <summary>
    ''' Expiry taken from the form's selectedExpiry and written back to it on restore.
    ''' </summary>
    Public tenor As String
    ''' <summary>
    ''' Saved option grid layout; it stays Nothing until the first SetFrom, and CopyToCore skips the
    ''' grid load while it is Nothing.
    ''' </summary>
    Public xmlOptionGrid As PTXmlGrid

    Protected Overrides Sub CopyToCore(ByVal target As Form)

        MyBase.CopyToCore(target)

        ' A form built by a template load does not take the saved expiry: the stored tenor itself
        ' is cleared before it is applied, so selectedExpiry receives an empty string.
        If CType(target, Forms.PTForm).createdByTemplateLoad Then
            Me.tenor = ""
        End If
        ' Both radio buttons are set explicitly, so the restored choice does not depend on the
        ' form's designer defaults.
        CType(target, Forms.PTFormOptionQuotes).RadioButtonPuts.Checked = Me.puts
        CType(target, Forms.PTFormOptionQuotes).RadioButtonCalls.Checked = Not Me.puts
        CType(target, Forms.PTFormOptionQuotes).selectedExpiry = Me.tenor

        If xmlOptionGrid IsNot Nothing Then
            CType(target, Forms.PTFormOptionQuotes).PtGridOptionView.Load(xmlOptionGrid)
        End If

    End Sub

    Public Overrides Sub SetFrom(ByRef source As Form)

        MyBase.SetFrom(source)
        Me.puts = CType(source, Forms.PTFormOptionQuotes).RadioButtonPuts.Checked
        Me.tenor = CType(source, Forms.PTFormOptionQuotes).selectedExpiry
        ' The grid record is created once and then reused, so later SetFrom calls have the grid's
        ' Save write into the same object.
        If Me.xmlOptionGrid Is Nothing Then
            Me.xmlOptionGrid = New workspace.PTXmlGrid
        End If
        CType(source, Forms.PTFormOptionQuotes).PtGridOptionView.Save(Me.xmlOptionGrid)

    End Sub

    Public Overrides Function IsEqual(ByRef source As Form) As Boolean
        If Not MyBase.IsEqual(source) Then
            Return False
        End If
        ' Puts and expiry are checked first, so the grid snapshot below is only built when both
        ' still match.
        Dim psource As Forms.PTFormOptionQuotes = source
        If psource.RadioButtonPuts.Checked <> Me.puts Then
            Return False
        End If
        If psource.selectedExpiry <> Me.tenor Then
            Return False
        End If

        ' A fresh snapshot of the live option grid is taken so the comparison does not change the
        ' stored option grid; with none stored, they differ.
        Dim newXmlGrid As New PTXmlGrid
        psource.PtGridOptionView.Save(newXmlGrid)
        Return xmlOptionGrid IsNot Nothing AndAlso xmlOptionGrid.IsEqual(newXmlGrid)

    End Function

End Class
Public Class PTWorkspaceWinOptionQuotesSheet
    Inherits PTWorkspaceWinCashQuoteExp

    Public puts As Boolean
    Public tenor As String
    Public xmlOptionGrid As PTXmlGrid

    ''' <summary>
    ''' Unlike the option quotes record, the saved tenor is applied here even to forms created by a
    ''' template load.
    ''' </summary>
    Protected Overrides Sub CopyToCore(ByVal target As Form)

        MyBase.CopyToCore(target)
        CType(target, Forms.PTFormOptionQuotesSheet).RadioButtonPuts.Checked = Me.puts
        CType(target, Forms.PTFormOptionQuotesSheet).RadioButtonCalls.Checked = Not Me.puts
        CType(target, Forms.PTFormOptionQuotesSheet).selectedExpiry = Me.tenor

        If Me.xmlOptionGrid IsNot Nothing Then
            CType(target, Forms.PTFormOptionQuotesSheet).PtGridOptionView.Load(Me.xmlOptionGrid)
        End If

    End Sub

    Public Overrides Sub SetFrom(ByRef source As Form)

        MyBase.SetFrom(source)
        Me.puts = CType(source, Forms.PTFormOptionQuotesSheet).RadioButtonPuts.Checked
        Me.tenor = CType(source, Forms.PTFormOptionQuotesSheet).selectedExpiry
        If Me.xmlOptionGrid Is Nothing Then
            Me.xmlOptionGrid = New PTXmlGrid
        End If
        CType(source, Forms.PTFormOptionQuotesSheet).PtGridOptionView.Save(Me.xmlOptionGrid)

    End Sub

    Public Overrides Function IsEqual(ByRef source As Form) As Boolean
        If Not MyBase.IsEqual(source) Then
            Return False
        End If
        If CType(source, Forms.PTFormOptionQuotesSheet).RadioButtonPuts.Checked <> Me.puts Then
            Return False
        End If
        Return True
    End Function

End Class
Public Class PTWorkspaceWinOptionQuant
    Inherits workspace.PTWorkspaceWindow

    ''' <summary>
    ''' Enabled exactly when the application's ShowOptionQuant setting is on; this record carries no
    ''' other state.
    ''' </summary>
    Public Overrides ReadOnly Property IsWindowEnabled As Boolean
        Get
            Return Main.ptApplication.ShowOptionQuant
        End Get
    End Property
End Class
Public Class PTWorkspaceWinOrder
    Inherits PTWorkspaceWindow

    ''' <summary>
    ''' Operation type held as a plain Integer and cast to Models.PTOrderOperationType on restore.
    ''' </summary>
    Public operationType As Integer
    Public product As String
    Public quantity As Long
    Public isCash As Boolean
    Public isPut As Boolean
    Public isCall As Boolean
    Public panelAcctVisible As Boolean
    Public buttonBuyTop As Integer
    Public buttonSellTop As Integer
    Public buttonDismissTop As Integer

    Protected Overrides Sub CopyToCore(ByVal target As Form)

        MyBase.CopyToCore(target)
        Dim pTarget As Forms.PTFormOrder = target
        ' InitializeForm runs first, so the size, radio buttons and button positions set below are
        ' the values the restored form ends with.
        pTarget.InitializeForm(CType(Me.operationType, Models.PTOrderOperationType), Me.product)
        ' NumericUpDown throws ArgumentOutOfRangeException for a value outside its Minimum and
        ' Maximum, so the saved quantity must still fit the control's range.
        pTarget.NumericUpDownSize.Value = Me.quantity
        pTarget.RadioButtonCash.Checked = Me.isCash
        pTarget.RadioButtonCall.Checked = Me.isCall
        pTarget.RadioButtonPut.Checked = Me.isPut
        pTarget.ButtonBuy.Top = Me.buttonBuyTop
        pTarget.ButtonSell.Top = Me.buttonSellTop
        pTarget.ButtonDismiss.Top = Me.buttonDismissTop

    End Sub

    Public Overrides Sub SetFrom(ByRef source As Form)

        MyBase.SetFrom(source)
        Dim pSource As Forms.PTFormOrder = source
        Me.operationType = pSource.OperationType
        Me.product = pSource.product
        ' NumericUpDown.Value is a Decimal; converting it to Long rounds away any fractional part.
        Me.quantity = pSource.NumericUpDownSize.Value
        Me.isCash = pSource.RadioButtonCash.Checked
        Me.isCall = pSource.RadioButtonCall.Checked
        Me.isPut = pSource.RadioButtonPut.Checked
        Me.buttonBuyTop = pSource.ButtonBuy.Top
        Me.buttonSellTop = pSource.ButtonSell.Top
        Me.buttonDismissTop = pSource.ButtonDismiss.Top

    End Sub

    Public Overrides Function IsEqual(ByRef source As Form) As Boolean

        If Not MyBase.IsEqual(source) Then
            Return False
        End If

        Dim psource As Forms.PTFormOrder = source
        If Me.operationType <> psource.OperationType Then
            Return False
        End If

        If Me.product <> psource.product Then
            Return False
        End If

        If psource.NumericUpDownSize.Value <> Me.quantity Then
            Return False
        End If

        If psource.RadioButtonCash.Checked <> Me.isCash Then
            Return False
        End If

        If psource.RadioButtonCall.Checked <> Me.isCall Then
            Return False
        End If

        If psource.RadioButtonPut.Checked <> Me.isPut Then
            Return False
        End If

        Return True

    End Function

End Class
Public Class PTWorkspaceWinOrderTicketView
    Inherits PTWorkspaceWindow

    Public product As String
    ''' <summary>
    ''' Multi-leg strategy; it is Nothing unless it was captured while the application's
    ''' UseMultiLegTicket setting was on.
    ''' </summary>
    Public institutionalStrategy As Nullable(Of Models.PTMultiLegStrategyType)

    Protected Overrides Sub CopyToCore(ByVal target As Form)

        MyBase.CopyToCore(target)
        Dim pTarget As Forms.PTFormOrderTicketView = target
        pTarget.InitializeForm(Main.GetUserOperationType(), Me.product)
        If Main.ptApplication.UseMultiLegTicket Then
            ' GetValueOrDefault yields the enum's zero value when no strategy was saved, for
            ' example when a workspace saved with multi-leg tickets off is restored with them on.
            pTarget.StrategyType = Me.institutionalStrategy.GetValueOrDefault()
        End If

    End Sub

    Public Overrides Sub SetFrom(ByRef source As Form)

        MyBase.SetFrom(source)
        Dim pSource As Forms.PTFormOrderTicketView = source
        Me.product = pSource.Product
        If Main.ptApplication.UseMultiLegTicket Then
            Me.institutionalStrategy = pSource.StrategyType
        Else
            Me.institutionalStrategy = Nothing
        End If


    End Sub

End Class
Public Class PTWorkspaceWinReports
    Inherits PTWorkspaceWindow
    ''' <summary>
    ''' Whether the reports form shows the contract specification; it is copied to and from the
    ''' form's field of the same name.
    ''' </summary>
    Public contractSpecification As Boolean

    Protected Overrides Sub CopyToCore(ByVal target As Form)

        MyBase.CopyToCore(target)
        CType(target, Forms.PTFormReports).contractSpecification = contractSpecification

    End Sub

    Public Overrides Sub SetFrom(ByRef source As Form)

        MyBase.SetFrom(source)
        Dim pSource As Forms.PTFormReports = source
        Me.contractSpecification = pSource.contractSpecification

    End Sub

End Class
Public Class PTWorkspaceWinTraderChat
    Inherits PTWorkspaceWindow
    ''' <summary>
    ''' Returns the chat form's shared singleton instead of a new instance, so restoring the
    ''' workspace reuses that one form.
    ''' </summary>
    Protected Overrides Function CreateFormCore() As Form
        Return Forms.PTFormTraderChat.GetSingleton()
    End Function
End Class
End Namespace
