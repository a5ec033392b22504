Imports System.Data.SqlClient
Imports ProTrader.Base
Imports ProTrader.config
Imports ProTrader.BLL
Imports ProTrader.CommonEnums
Imports Models
Imports PTJabber
Imports System.ComponentModel
Imports ProTrader.Utilities
Imports ProTrader.Controls

Namespace Forms
Partial Public Class PTFormOrder
    Inherits PTFormPrices
    Implements Base.IOrderForm


    ''' <summary>Maximum value for limit price</summary>
    Private mMAX_VALUE As Integer = 2 * 1000 * 1000 * 1000
    ''' <summary>The operation that the form is all about</summary>
    Protected mOperation As [Models].PTOrderOperationType
    '''<summary>
    '''The deal manager used by the form to display records in the AccountSelector
    ''' </summary>
    Private mAccountManager As PTAccountSelectorManager

    ''' <summary>The selected item in the Products combo box</summary>
    Private mSelectedProduct As PTListItem(Of String)

    ''' <summary> The previous product</summary>
    Private mPreviousProduct As String

    ''' <summary>The currency that separates both currencies in the product</summary>
    Private mAtSymbol As String

    ''' <summary>The option quote row associated with the product</summary>
    Private mOptionQuoteRow As Base.PTOptionQuoteRow
    ''' <summary>The option quote associated with the product and</summary>


    Private mOptionQuote As MibeVanPricesInterfaces.IOptionQuote

    ''' <summary>if an update of the strike and tenor is required</summary>
    Private mUpdateStrikeParam As Boolean = False

    ''' <summary>the old order strike. It is used to detect a change of strike</summary>
    Private mOrderStrike As Double

    ''' <summary>Open position associated with the order</summary> 
    Protected mOpenPosition As BridgeTraderInterfaces.IBTOpenPosition

    ''' <summary>The order number of the order that should be executed</summary>
    Private mOrderNumber As Long

    ''' <summary>Is the form loaded</summary>
    Private mFormLoaded As Boolean = False
    ''' <summary>Last off exchanges price received</summary>
    Private mLastBid As Double
    ''' <summary>
    ''' Pairs with mLastBid as the last off-exchange ask received.
    ''' </summary>
    Private mLastAsk As Double

    ''' <summary>
    ''' Created by a field initializer, so it exists before the constructor body and
    ''' InitializeComponent run; being WithEvents, its Handles clauses are wired as soon as it is
    ''' assigned.
    ''' </summary>
    Private WithEvents mOrder As Base.PTOrder = New Base.PTOrder(Main.Main.ptApplication)

    ''' <summary>Order type being currently used</summary>
    Protected mOrderType As BridgeTraderInterfaces.BridgeTraderOrderType

    ''' <summary>Time in force type being currently used</summary>
    Protected mTimeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce

    ''' <summary>Last price received</summary>
    Private mFill As Double

    ''' <summary> the title of the change order form</summary>
    Protected mChangeTitle As String
    ''' <summary> the title of the close position order form</summary>
    Protected mCloseTitle As String
    ''' <summary> the title of the create order form</summary>
    Protected mCreateTitle As String
    Protected mCreateTitle_ As String

    ''' <summary>Person used by the user if there is no people</summary>
    Protected mDefaultPerson As String

    ''' <summary> Indicates that the order form is updating some fields.
    ''' Used to prevent triggering events while updating fields </summary>
    Private mUpdating As Boolean = False
    ''' <summary>
    ''' Thread Synchronization Primitive used when sending a order (IT WILL LOCK ALL UI ACCESS)    
    ''' 0 = not acquired , 1 = acquired
    ''' </summary>    
    Protected sellBuyButtonClickSyncPrimitive As Int32 = 0

    ''' <summary>
    ''' Thread Synchronization Primitive used to prevent several order being in progress
    ''' </summary>    
    Protected orderInProgressSyncObject As Object = New Object()

    ''' <summary>The minimal order size</summary>
    Protected mMinSize As Double
    ''' <summary>Boolean to enable or disable the Buy And Sell Buttons</summary>
    Protected mEnableBuySellButtons As Boolean = True
    ''' <summary>Boolean if we enable or disable button when receive new price</summary>
    Private mEnableButtonsOnPriceUpdate As Boolean
    ''' <summary>
    ''' Boolean representing if we need to initialize control
    ''' </summary>
    Private mInitializeControls As Boolean = True

    ''' <summary>Account selected by user</summary>
    Private mUserAcc As PTConfiguration.PTAccountWorkspaces
    ''' <summary>Label necessary to get commission Label value</summary>
    Private mCommissionLbl As String
    ''' <summary>Commission Label value, note that is differ of strategy</summary>    
    Private mCommission As Double

    ''' <summary>Selected account</summary>
    Protected mAccount As BridgeTraderInterfaces.IBTAccount
    Private mFormActivated As Boolean = False


    Private mNoOfferThisExpiry As String
    ''' <summary>
    ''' Zero until a custom order size is set.
    ''' </summary>
    Private mCustomOrderSize As Integer = 0
    
#Region " Windows Form Designer generated code "

    Sub New()
        ' Same as New(False, False): not loaded by a workspace and not dockable.
        MyClass.New(False, False)
    End Sub

    Public Sub New(ByVal dockableWindow As Boolean)
        ' Delegates with LoadedByWorkspace set to False.
        MyClass.New(False, dockableWindow)
    End Sub

    ' CONSTANTS
    Private noOptionData As Boolean = False ' flag to indicate no option Quate data found for order currency pair

    ''' <summary>
    ''' False by default; mCanGroupTrade is only assigned in the constructor at run time, so it
    ''' stays False in the designer.
    ''' </summary>
    Protected mIsGroupOrderForm As Boolean = False
    Protected mCanGroupTrade As Boolean
    ''' <summary>
    ''' Set by a field initializer, so it is already available when the constructor reads
    ''' CanGroupTrade below.
    ''' </summary>
    Protected mApplication As Base.PTApplication = Main.Main.ptApplication

    Public Sub New(ByVal LoadedByWorkspace As Boolean, ByVal dockableWindow As Boolean)
        MyBase.New(LoadedByWorkspace, dockableWindow, True)
        Category = ProTrader.workspace.FxbCategory.Unknown

        ' The option quote row is only created at run time, so in the designer it stays Nothing
        ' and code reached there must tolerate that.
        If False = DesignMode Then
            mOptionQuoteRow = New Base.PTOptionQuoteRow(Main.Main.ptApplication)
        End If
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        If Not Main.Main.workspace Is Nothing Then
            ' Registering here means the workspace holds a reference to this form until Dispose
            ' removes the same handler; the two must stay paired or closed forms keep receiving
            ' language updates.
            AddHandler Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
        End If

        ' Everything in this block needs the running application and current user; in the designer
        ' mCanGroupTrade, mDefaultPerson, mAccountManager and the title strings keep their
        ' defaults.
        If Not DesignMode Then
            mCanGroupTrade = mApplication.CanGroupTrade()

            mDefaultPerson = Base.PTUser.currentUser.ID

            InitializeAccountSelector(AccountSelector, ToolTip)

            ' Must come after InitializeAccountSelector, because the manager is taken from the
            ' selector that call sets up.
            mAccountManager = AccountSelector.AccountManager

            ' Hides the all-persons entry while no office is selected.
            Me.mAccountManager.ShowAllPersonItemForUnselectedOffice = False

            'my developer VB6 decided that FormBorderStyle was not inheritable
            Me.mFormBorderStyle = MyBase.FormBorderStyle

            ' The titles are only filled at run time, so mChangeTitle, mCloseTitle and
            ' mCreateTitle are Nothing in the designer.
            SetTitleStrings()
        End If

    End Sub

    ''' <summary>Dispose</summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' components is only created when the designer adds components, so it can be Nothing
            ' here.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            If Not Main.Main.workspace Is Nothing Then
                ' Removed only on the disposing path, mirroring the AddHandler in the constructor,
                ' so the finalizer path never touches the shared workspace.
                RemoveHandler Main.Main.workspace.OnLanguageUpdate, AddressOf UpdateLanguage
            End If
        End If
        ' Always called last, whether or not disposing is true, so the base form releases its own
        ' resources after this form's handlers are gone.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents LabelAcc As System.Windows.Forms.Label
    Friend WithEvents PanelParamAndButtons As System.Windows.Forms.Panel
    Friend WithEvents LabelStatus As System.Windows.Forms.Label

    Friend WithEvents cboProduct As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButtonCash As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonPut As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonCall As System.Windows.Forms.RadioButton
    Friend WithEvents NumericUpDownStrike As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboTenor As System.Windows.Forms.ComboBox
    Friend WithEvents LabelStrike As System.Windows.Forms.Label
    Friend WithEvents LabelTenor As System.Windows.Forms.Label
    Friend WithEvents GroupBoxProduct As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxCash As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxOption As System.Windows.Forms.GroupBox
    Friend WithEvents NumericUpDownSize As System.Windows.Forms.NumericUpDown

    Friend WithEvents RadioButtonHundred As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonTen As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonOne As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBoxSize As System.Windows.Forms.GroupBox


    Friend WithEvents GroupBoxType As System.Windows.Forms.GroupBox

    Friend WithEvents cboOrderType As System.Windows.Forms.ComboBox
    Friend WithEvents cboOrderTypeExt As System.Windows.Forms.ComboBox

    Friend WithEvents NumericUpDownLimit As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelAt As System.Windows.Forms.Label

    Friend WithEvents ButtonSell As System.Windows.Forms.Button
    Friend WithEvents ButtonBuy As System.Windows.Forms.Button
    Friend WithEvents ButtonDismiss As System.Windows.Forms.Button
    Friend WithEvents CheckBoxCommission As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxCommission As System.Windows.Forms.TextBox
    Friend WithEvents LabelCommissionBuy As System.Windows.Forms.Label
    Friend WithEvents LabelCommissionSell As System.Windows.Forms.Label
    Friend WithEvents AccountSelector As ProTrader.Controls.PTAccountSelector
    Friend WithEvents CheckBoxContingent As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxContingentStop As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxContingentLimit As System.Windows.Forms.CheckBox
    Friend WithEvents lblOneCancelsOther As System.Windows.Forms.Label
    Friend WithEvents cboOrderTypeContLimitExt As System.Windows.Forms.ComboBox
    Friend WithEvents NumericUpDownContLimit As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboOrderTypeContStopExt As System.Windows.Forms.ComboBox
    Friend WithEvents NumericUpDownContStop As System.Windows.Forms.NumericUpDown
#End Region

    ''' <summary>
    ''' False by default, so the form does not open as a spot limit order unless this is set.
    ''' </summary>
    Private mOpenAsSpotLimitOrder As Boolean = False
    ''' <summary> ptx0080 - buy/sell at 0 spot limit order </summary>  
    Private mRequestedPriceForSpotLimit As Double = Double.NegativeInfinity

End Class

End Namespace
