' Hosts one of five tool user controls in a form: the constructor picks the control and the client
' size from the tool type. The control is attached lazily. Until the control raises Loaded, each
' VisibleChanged calls LoadControl. On its first pass, LoadControl fetches the trader service,
' wires its Execute event, hands the service and a style service to the control, and adds the
' control hidden to pnlTool. Execute events then open an order result window owned by this form,
' tagged with the order method that the tool type maps to. Language changes, style changes and
' closing are forwarded to the hosted control.
Imports EvtaTro.Tools.Common
Imports EvtaTro.Tools.Common.Interfaces
Imports EvtaTro.Tools.Common.Services.Language

Namespace Forms
Partial Public Class PTFormFXTools
    Inherits PTForm

    ''' <summary>
    ''' Also serves as the guard in LoadControl: once it is set, the service and control are never
    ''' wired again.
    ''' </summary>
    Friend m_EvtaTroTraderService As EvtaTro.Tools.Common.Services.EvtaTroTrader.IEvtaTroTraderService

    ''' <summary>
    ''' Assigned only in the constructor and read by every later step; FormClosing and
    ''' UpdateLanguage check it for Nothing before use.
    ''' </summary>
    Private m_currentControl As IEvtaTroToolsUserControl
    Private m_LanguageService As ILanguageService
    Private m_StyleService As EvtaTro.Tools.Common.Services.Style.IStyleService
    Private m_application As ProTrader.Base.PTApplication
    Private m_symbol As String
    Private m_fxToolType As FXToolTypes

    'Creating a new Fx Tool
    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean, ByVal fxToolType As FXToolTypes, ByRef symbol As String)
        MyBase.New(LoadedByWorkspace, dockableWindow)
        InitializeComponent()
        m_symbol = symbol
        m_application = Main.Main.ptApplication
        m_LanguageService = Main.Main.GetLanguageService()
        Me.m_fxToolType = fxToolType
        ' Each branch pairs a control with a fixed client size, for example MarginCalculator gives
        ' a 690 by 370 client area.
        Select Case fxToolType
            Case FXToolTypes.OptionCalculator
                m_currentControl = New EvtaTro.Tools.OptionCalculator.UI.DevEx.OptionCalculatorUserControl(m_LanguageService)
                Me.ClientSize = New System.Drawing.Size(845, 635)

            Case FXToolTypes.MarginCalculator
                m_currentControl = New EvtaTro.Tools.MarginCalculator.UI.DevEx.MarginCalculatorUserControl(m_LanguageService)
                Me.ClientSize = New System.Drawing.Size(690, 370)

            Case FXToolTypes.PricingModel
                m_currentControl = New EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.VolatilityPricingModelUserControl(m_LanguageService)
                Me.ClientSize = New System.Drawing.Size(810, 600)

            Case FXToolTypes.RiskManager
                m_currentControl = New EvtaTro.Tools.RiskManager.UI.DevEx.RiskManagerUserControl(m_LanguageService)
                Me.ClientSize = New System.Drawing.Size(1000, 530)

            Case FXToolTypes.StrategyOptimizer
                m_currentControl = New EvtaTro.Tools.StrategyOptimizer.UI.DevEx.StrategyOptimizerUserControl(m_LanguageService)
                Me.ClientSize = New System.Drawing.Size(1080, 580)

        End Select

    End Sub

    ''' <summary>
    ''' For a risk manager window this returns "PTFormFXTools.RiskManager".
    ''' </summary>
    Friend Overrides Function ScreenName() As String
        Return "PTFormFXTools." & m_fxToolType.ToString
    End Function

    Public ReadOnly Property OrderMethod() As ProTrader.Base.PTOrder.orderMethods
        Get
            Dim toolOrderMethod As ProTrader.Base.PTOrder.orderMethods
            ' The Case Else branch is reached only for a value outside the five enum members.
            Select Case FXToolType
                Case FXToolTypes.OptionCalculator
                    toolOrderMethod = ProTrader.Base.PTOrder.orderMethods.option_calculator
                Case FXToolTypes.PricingModel
                    toolOrderMethod = ProTrader.Base.PTOrder.orderMethods.pricing_model
                Case FXToolTypes.RiskManager
                    toolOrderMethod = ProTrader.Base.PTOrder.orderMethods.risk_manager
                Case FXToolTypes.MarginCalculator
                    toolOrderMethod = ProTrader.Base.PTOrder.orderMethods.margin_calculator
                Case FXToolTypes.StrategyOptimizer
                    toolOrderMethod = ProTrader.Base.PTOrder.orderMethods.strategy_optimizer
                Case Else
                    toolOrderMethod = ProTrader.Base.PTOrder.orderMethods.unspecified_tool
            End Select
            Return toolOrderMethod
        End Get
    End Property

    Public ReadOnly Property Symbol As String
        Get
            Return m_symbol
        End Get
    End Property

    Public ReadOnly Property FXToolType As FXToolTypes
        Get
            Return m_fxToolType
        End Get
    End Property

    ''' <summary>
    ''' Gives the hosted control a chance to run its own close logic before the form goes away.
    ''' </summary>
    Private Sub PTFormFXTools_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If m_currentControl IsNot Nothing Then
            m_currentControl.OnBeforeClose()
        End If
    End Sub

    ''' <summary>
    ''' Applies the configured culture to the hosted control first, then logs which tool was opened.
    ''' </summary>
    Protected Overrides Sub OnLoadCore()
        UpdateLanguage()
        Models.Application.ApplicationModel.Logger.WriteToLog("Opening tool: " & m_fxToolType.ToString, EvtaTro.ProTrader.Model.Interfaces.LoggerConstants.LogLevel.Info)
    End Sub

    Private Sub LoadControl()
        ' VisibleChanged can fire several times before Loaded arrives, so this check keeps the
        ' Execute handler from being added twice.
        If m_EvtaTroTraderService Is Nothing Then
            m_EvtaTroTraderService = m_application.GetFxBTraderService()
            ' Execute is raised by the service, possibly off the UI thread; ExecuteHandler
            ' marshals back itself.
            AddHandler m_EvtaTroTraderService.Execute, AddressOf ExecuteHandler
            m_currentControl.EvtaTroTraderService = m_EvtaTroTraderService
            ' Calling UpdateStyle here gives the control its StyleService before it is added to
            ' the panel.
            UpdateStyle()

            ' The control stays hidden until it raises Loaded, so partly initialised contents are
            ' not shown.
            m_currentControl.HideContents()
            AddHandler m_currentControl.Loaded, AddressOf control_Loaded
            pnlTool.Controls.Add(CType(m_currentControl, Control))
        End If
    End Sub

    ''' <summary>
    ''' Setting the flag stops later VisibleChanged events from calling LoadControl.
    ''' </summary>
    Private Sub control_Loaded(ByVal sender As Object, ByVal e As EventArgs)
        CType(sender, IEvtaTroToolsUserControl).ShowContents()
        m_isControlLoaded = True
    End Sub

    Protected Overrides ReadOnly Property DefaultTitle() As String
        Get
            Dim titleText As String
            ' The title is chosen by the runtime type of the hosted control; "PTForm" is used only
            ' when none of the five types matches.
            If TypeOf (m_currentControl) Is EvtaTro.Tools.OptionCalculator.UI.DevEx.OptionCalculatorUserControl Then
                ' Local control
                titleText = mStrings.GetValue("label.option.calculator.titlecase")
            ElseIf TypeOf (m_currentControl) Is EvtaTro.Tools.MarginCalculator.UI.DevEx.MarginCalculatorUserControl Then
                ' Local control
                titleText = mStrings.GetValue("label.margin.calculator.titlecase")
            ElseIf TypeOf (m_currentControl) Is EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.VolatilityPricingModelUserControl Then
                ' Local control
                titleText = mStrings.GetValue("label.volatility.pricing.model.titlecase")
            ElseIf TypeOf (m_currentControl) Is EvtaTro.Tools.RiskManager.UI.DevEx.RiskManagerUserControl Then
                ' Local control
                titleText = mStrings.GetValue("label.risk.manager.titlecase")
            ElseIf TypeOf (m_currentControl) Is EvtaTro.Tools.StrategyOptimizer.UI.DevEx.StrategyOptimizerUserControl Then
                ' Local control
                titleText = mStrings.GetValue("label.strategy.optimizer.titlecase")
            Else
                'For the workspace.
                titleText = "PTForm"
            End If
            Return titleText
        End Get
    End Property

    Public Overrides Sub UpdateLanguage()
        If m_currentControl IsNot Nothing Then
            If m_currentControl.LanguageService IsNot Nothing Then
                Try
                    ' If ChangeCulture fails, the error is shown in a message box and the base
                    ' form's language update still runs.
                    m_currentControl.LanguageService.ChangeCulture(Main.Main.config.parameters.language)
                Catch ex As Exception
                    mMsgBox.ErrorMsg(mStrings.GetValue("error.language.update.failed.sentencecase"), ex)
                End Try
            End If
        End If
        MyBase.UpdateLanguage()
    End Sub

    Public Overrides Sub UpdateStyle()
        MyBase.UpdateStyle()

        ' When the workspace defines grid styles, the whole workspace is serialised and applied as
        ' an XML override on top of the defaults file. Otherwise, only the defaults file is used.
        ' A new StyleService is built on every call.
        If Main.Main.workspace.styles.grid IsNot Nothing Then
            m_StyleService = New EvtaTro.Tools.Common.Services.Style.StyleService(Main.Main.config.defaultStylesFile)
            m_StyleService.SetXMLOverride(Main.Main.workspace.SaveToString)
        Else
            m_StyleService = New EvtaTro.Tools.Common.Services.Style.StyleService(Main.Main.config.defaultStylesFile)
        End If
        m_currentControl.StyleService = m_StyleService
    End Sub

    Private Delegate Sub ExecuteHandlerDelegate(ByVal sender As Object, ByVal e As System.EventArgs)
    Private Sub ExecuteHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Invoking through the top-level control re-enters this same method on the UI thread,
        ' where the else branch runs.
        If Me.InvokeRequired Then
            Me.TopLevelControl.Invoke(New ExecuteHandlerDelegate(AddressOf ExecuteHandler), sender, e)
        Else
            ' The event sender must be an IOrders; CType throws for any other type.
            Dim order As BridgeTraderInterfaces.IOrders = CType(sender, BridgeTraderInterfaces.IOrders)
            Dim showOrderTypeAndPrice As Boolean
            Select Case FXToolType
                ' Order type and price are hidden for the margin calculator, risk manager and
                ' strategy optimizer, and shown for the option calculator and pricing model.
                Case FXToolTypes.MarginCalculator, FXToolTypes.RiskManager, FXToolTypes.StrategyOptimizer
                    showOrderTypeAndPrice = False
                Case Else
                    showOrderTypeAndPrice = True
            End Select
            Dim form As New PTFormOrderResult(False, False, order, showOrderTypeAndPrice, OrderMethod, Nothing)
            ' The result window is positioned and shown only when its result grid exists.
            If form IsNot Nothing AndAlso form.PTOrderResultGrid IsNot Nothing Then
                form.StartPosition = FormStartPosition.CenterScreen
                form.Owner = Me
                form.Show()
            End If
        End If
    End Sub

    Private m_isControlLoaded As Boolean = False
    ''' <summary>
    ''' VisibleChanged fires on both show and hide, so loading is retried until the control confirms
    ''' Loaded.
    ''' </summary>
    Private Sub PTFormFXTools_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If m_isControlLoaded = False Then
            LoadControl()
        End If
    End Sub

    ''' <summary>
    ''' Each member selects a hosted control in the constructor, an order method in OrderMethod and
    ''' a title in DefaultTitle.
    ''' </summary>
    Public Enum FXToolTypes
        OptionCalculator
        MarginCalculator
        PricingModel
        RiskManager
        StrategyOptimizer
    End Enum

End Class
End Namespace
