' Records the workspace state of specific trading windows, with one PTWorkspaceWindow subclass per
' form type. SetFrom captures a live form's grid layout, account selection or other settings into
' public fields that the workspace serializes. CopyToCore first applies the base position and
' size, then pushes those fields onto a newly created form. IsEqual runs the base comparison
' first, then takes a fresh reading of the form to tell whether anything changed since the last
' save. Most overrides cast the form straight to one concrete class, so each record must be paired
' with the kind of form it was taken from.
Option Explicit On

Imports System.Xml.Serialization
Imports ProTrader.Forms

Namespace workspace
    ''' <summary>
    ''' Keeps the accounts window's account selection and a grid layout whose meaning depends on
    ''' formView. In form view it is a layout the form holds aside; otherwise it is a snapshot of
    ''' the live account grid.
    ''' </summary>
    Public Class PTWorkspaceWinAccounts
        Inherits PTWorkspaceWindow

        Public xmlGrid As PTXmlGrid
        Public xmlAccount As PTXmlAccount
        ''' <summary>
        ''' Copy of the form's formView flag, stored so that restore and comparison follow the same
        ''' grid path the save took.
        ''' </summary>
        Public formView As Boolean
        ''' <summary>
        ''' Restores the accounts and refreshes the account grid with UpdateAccountGrid(False)
        ''' before any layout is applied. With no stored accounts, neither step runs.
        ''' </summary>
        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)
            Dim frm As PTFormAccounts = CType(target, PTFormAccounts)
            If Not xmlAccount Is Nothing Then
                frm.AccountManager.Load(xmlAccount)
                frm.UpdateAccountGrid(False)
            End If
            ' formView is set on the form before the layout decision below, and that decision
            ' reads the stored flag rather than the form's.
            frm.formView = formView
            If Not xmlGrid Is Nothing Then
                ' In form view, a stored layout with more than four columns is handed to the form
                ' as SavedGridView instead of being loaded, and one with four or fewer is dropped.
                ' Outside form view, the layout is loaded into the live grid. For example, six
                ' columns with formView True go to SavedGridView; three columns with formView True
                ' apply nothing; three columns with formView False are loaded.
                If xmlGrid.columns.Items.Count > 4 And formView Then
                    frm.SavedGridView = xmlGrid
                Else
                    If Not formView Then
                        frm.PTAccountGridView.Load(xmlGrid)
                    End If
                End If

            End If

        End Sub

        ''' <summary>
        ''' Reuses an existing xmlAccount, which AccountManager.Save writes into, but always
        ''' replaces xmlGrid. In form view it takes whatever SavedGridView returns, which may be
        ''' Nothing; otherwise it takes a new snapshot of the account grid.
        ''' </summary>
        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)
            If xmlAccount Is Nothing Then
                xmlAccount = New PTXmlAccount()
            End If
            Dim frm As PTFormAccounts = CType(source, PTFormAccounts)
            If frm.formView Then
                xmlGrid = frm.SavedGridView
            Else
                xmlGrid = New PTXmlGrid
                frm.PTAccountGridView.Save(xmlGrid)
            End If
            frm.AccountManager.Save(xmlAccount)
            Me.formView = frm.formView
        End Sub

        ''' <summary>
        ''' With no stored xmlAccount the windows differ. The grid is compared as SetFrom stores it:
        ''' the layout kept aside in form view, a snapshot of the live grid otherwise; a missing
        ''' layout equals only a missing one.
        ''' </summary>
        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            '
            ' first compare the basic attributes, that are available in PTWorkspaceWindow
            '
            If MyBase.IsEqual(source) = False Then
                Return False
            End If
            '
            ' now compare the window specific objects
            '
            Dim frm As PTFormAccounts = CType(source, PTFormAccounts)
            Dim xmlGrid As PTXmlGrid = frm.SavedGridView
            If Not frm.formView Then
                xmlGrid = New PTXmlGrid
                frm.PTAccountGridView.Save(xmlGrid)
            End If
            ' The If operator evaluates only the branch it picks, so PTXmlGrid.IsEqual is called
            ' only when both grids exist.
            If If(Me.xmlGrid Is Nothing OrElse xmlGrid Is Nothing, Me.xmlGrid IsNot xmlGrid, Not Me.xmlGrid.IsEqual(xmlGrid)) Then
                Return False
            End If
            Dim xmlAccount As New PTXmlAccount
            frm.AccountManager.Save(xmlAccount)
            Return Me.xmlAccount IsNot Nothing AndAlso Me.xmlAccount.IsEqual(xmlAccount)
        End Function

    End Class

    ''' <summary>
    ''' Saves and restores the option summary grid and its account selection, and compares both when
    ''' checking for changes.
    ''' </summary>
    Public Class PTWorkspaceWinAccountOptionsSummary
        Inherits PTWorkspaceWindow

        Public xmlGrid As PTXmlGrid
        Public xmlAccount As PTXmlAccount

        ''' <summary>
        ''' Restores the accounts before the grid layout. Each step is skipped when nothing was
        ''' stored, which leaves the form as it was created.
        ''' </summary>
        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)
            Dim frm As PTFormOptionSummary = CType(target, PTFormOptionSummary)
            If Not Me.xmlAccount Is Nothing Then
                frm.AccountManager.Load(Me.xmlAccount)
            End If
            If Not Me.xmlGrid Is Nothing Then
                frm.PTOptionSummaryGridView.Load(xmlGrid)
            End If
        End Sub

        ''' <summary>
        ''' Creates the grid and account records only when they are missing. After that, every save
        ''' passes the same instances to the grid and account Save calls.
        ''' </summary>
        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)
            If Me.xmlAccount Is Nothing Then
                Me.xmlAccount = New PTXmlAccount
            End If
            If Me.xmlGrid Is Nothing Then
                Me.xmlGrid = New PTXmlGrid
            End If
            ' The cast fails for any other form type, so this record only works with
            ' PTFormOptionSummary windows.
            Dim frm As PTFormOptionSummary = CType(source, PTFormOptionSummary)
            frm.PTOptionSummaryGridView.Save(xmlGrid)
            frm.AccountManager.Save(xmlAccount)
        End Sub

        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            '
            ' first compare the basic attributes, that are available in PTWorkspaceWindow
            '
            If MyBase.IsEqual(source) = False Then
                Return False
            End If
            '
            ' now compare the window specific objects
            '
            Dim frm As PTFormOptionSummary = CType(source, PTFormOptionSummary)
            ' Snapshots the live grid and accounts into new objects, so comparing never alters
            ' what is stored. The locals shadow the fields, hence Me. for the stored copies. With no
            ' stored grid or account the windows differ.
            Dim xmlGrid As New PTXmlGrid
            frm.PTOptionSummaryGridView.Save(xmlGrid)
            If Me.xmlGrid Is Nothing OrElse Not Me.xmlGrid.IsEqual(xmlGrid) Then
                Return False
            End If
            Dim xmlAccount As New PTXmlAccount
            frm.AccountManager.Save(xmlAccount)
            Return Me.xmlAccount IsNot Nothing AndAlso Me.xmlAccount.IsEqual(xmlAccount)
        End Function

    End Class

    ''' <summary>
    ''' Follows the same pattern as the option summary record, applied to the account summary form
    ''' and its grid.
    ''' </summary>
    Public Class PTWorkspaceWinAccountSummary
        Inherits PTWorkspaceWindow

        Public xmlGrid As PTXmlGrid
        Public xmlAccount As PTXmlAccount

        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)
            Dim frm As PTFormAccountSummary = CType(target, PTFormAccountSummary)
            If Not Me.xmlAccount Is Nothing Then
                frm.AccountManager.Load(Me.xmlAccount)
            End If
            If Not Me.xmlGrid Is Nothing Then
                frm.PTAccountSummaryGridView.Load(xmlGrid)
            End If
        End Sub

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)
            If Me.xmlGrid Is Nothing Then
                Me.xmlGrid = New PTXmlGrid
            End If
            If Me.xmlAccount Is Nothing Then
                Me.xmlAccount = New PTXmlAccount
            End If
            Dim frm As PTFormAccountSummary = CType(source, PTFormAccountSummary)
            ' The grid is written before the accounts, and neither call replaces the stored
            ' instances.
            frm.PTAccountSummaryGridView.Save(xmlGrid)
            frm.AccountManager.Save(xmlAccount)
        End Sub
        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            '
            ' first compare the basic attributes, that are available in PTWorkspaceWindow
            '
            If MyBase.IsEqual(source) = False Then
                Return False
            End If
            '
            ' now compare the window specific objects
            '
            Dim frm As PTFormAccountSummary = CType(source, PTFormAccountSummary)
            ' A new PTXmlGrid is filled on each comparison, so repeated checks never write into
            ' the stored layout. The grid is compared before the accounts, and the first
            ' difference ends the check.
            Dim xmlGrid As New PTXmlGrid
            frm.PTAccountSummaryGridView.Save(xmlGrid)
            If Me.xmlGrid Is Nothing OrElse Not Me.xmlGrid.IsEqual(xmlGrid) Then
                Return False
            End If
            Dim xmlAccount As New PTXmlAccount
            frm.AccountManager.Save(xmlAccount)
            Return Me.xmlAccount IsNot Nothing AndAlso Me.xmlAccount.IsEqual(xmlAccount)
        End Function

    End Class


    ''' <summary>
    ''' Stores the title, tab id and hyperlink of a BT pages window. There is no IsEqual override,
    ''' so only the base attributes are compared, and a change of tab or hyperlink alone does not
    ''' count as a difference.
    ''' </summary>
    Public Class PTWorkspaceWinBTPages
        Inherits PTWorkspaceWindow

        Public saveText As String
        Public saveTabID As Integer
        Public saveHyperlink As String
        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)
            Dim frm As ProTrader.Forms.PTFormBTPages = CType(target, ProTrader.Forms.PTFormBTPages)
            ' The base CopyToCore restores Name but not Text, so the window title is restored
            ' here.
            frm.Text = saveText
            frm.tab_id = saveTabID
            frm.hyperlink = saveHyperlink
        End Sub

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)
            Dim frm As ProTrader.Forms.PTFormBTPages = CType(source, ProTrader.Forms.PTFormBTPages)
            saveText = frm.Text
            saveTabID = frm.tab_id
            saveHyperlink = frm.hyperlink
        End Sub

    End Class

    ''' <summary>
    ''' Cash quote record whose extra state applies only when the form is a PTFormCashQuoteNew. Any
    ''' other form type gets just the base geometry.
    ''' </summary>
    Public Class PTWorkspaceWinCashQuote
        Inherits PTWorkspaceWindow

        ''' <summary>
        ''' Each list element is written as a PTXmlCashControl item named Symbols. The list starts
        ''' empty rather than Nothing, so a new record always has a list to hand to the form.
        ''' </summary>
        <XmlArrayItem(ElementName:="Symbols", IsNullable:=False, Type:=GetType(PTXmlCashControl), [Namespace]:="http://www.tradingdesk.example")>
        Public symbols As New ArrayList
        Public isInstrumentFinderExpanded As Boolean

        ''' <summary>
        ''' XmlSerializer calls ShouldSerialize followed by a member name to decide whether to write
        ''' that member. Here the symbols and the expander flag are written only when FormType
        ''' resolves to PTFormCashQuoteNew.
        ''' </summary>
        Public Function ShouldSerializesymbols() As Boolean
            ' FormType is Nothing when no assembly name is set or the type cannot be resolved, and
            ' the IsNothing test turns that into False.
            Return IsNothing(Me.FormType) = False AndAlso Me.FormType.Equals(GetType(ProTrader.Forms.PTFormCashQuoteNew))
        End Function

        Function ShouldSerializeisInstrumentFinderExpanded() As Boolean
            Return IsNothing(FormType) = False AndAlso FormType.Equals(GetType(ProTrader.Forms.PTFormCashQuoteNew))
        End Function

        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)
            If TypeOf target Is ProTrader.Forms.PTFormCashQuoteNew Then
                Dim targetForm = CType(target, ProTrader.Forms.PTFormCashQuoteNew)
                targetForm.LoadCashControls(symbols)
                targetForm.IsExpanderExpanded = isInstrumentFinderExpanded
            End If
        End Sub

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)
            If TypeOf source Is ProTrader.Forms.PTFormCashQuoteNew Then
                Dim sourceForm = CType(source, ProTrader.Forms.PTFormCashQuoteNew)
                ' The existing symbols list is passed to SaveCashControls to fill, rather than
                ' being replaced.
                sourceForm.SaveCashControls(symbols)
                isInstrumentFinderExpanded = sourceForm.IsExpanderExpanded
            End If
        End Sub

        ''' <summary>
        ''' Only the base attributes decide equality; the symbol list and the expander state are not
        ''' compared.
        ''' </summary>
        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            '
            ' first compare the basic attributes, that are available in PTWorkspaceWindow
            '
            If MyBase.IsEqual(source) = False Then
                Return False
            End If
            '
            ' now compare the window specific objects
            '
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Stores only the quote grid layout of a PTFormCashQuoteExp form.
    ''' </summary>
    Public Class PTWorkspaceWinCashQuoteExp
        Inherits PTWorkspaceWindow
        Public xmlGrid As PTXmlGrid
        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)
            Dim expType = GetType(ProTrader.Forms.PTFormCashQuoteExp)
            Dim isR = ProTrader.Forms.PTForm.IsDescendentOf(target.GetType.BaseType, expType)
            ' The target is cast only when a layout is stored, so without one just the base
            ' geometry is applied.
            If Not xmlGrid Is Nothing Then
                Dim frm As PTFormCashQuoteExp = CType(target, PTFormCashQuoteExp)
                frm.PTQuoteGridView.Load(xmlGrid)
            End If
        End Sub

        ''' <summary>
        ''' The grid record is created once and then rewritten by each save.
        ''' </summary>
        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)
            If xmlGrid Is Nothing Then
                xmlGrid = New PTXmlGrid
            End If
            Dim frm As PTFormCashQuoteExp = CType(source, PTFormCashQuoteExp)
            frm.PTQuoteGridView.Save(xmlGrid)
        End Sub

        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            '
            ' first compare the basic attributes, that are available in PTWorkspaceWindow
            '
            If MyBase.IsEqual(source) = False Then
                Return False
            End If
            '
            ' now compare the window specific objects
            '
            Dim frm As PTFormCashQuoteExp = CType(source, PTFormCashQuoteExp)
            ' Compares a fresh snapshot of the live grid against the stored layout; with none
            ' stored, they differ.
            Dim xmlGrid As New PTXmlGrid
            frm.PTQuoteGridView.Save(xmlGrid)
            Return Me.xmlGrid IsNot Nothing AndAlso Me.xmlGrid.IsEqual(xmlGrid)
        End Function

    End Class

    ''' <summary>
    ''' Chart window record. The field initializers are the settings a new record starts with, and
    ''' they remain when a deserialized workspace lacks the element.
    ''' </summary>
    Public Class PTWorkspaceWinChartFX
        Inherits PTWorkspaceWindow

        Public Symbol As String = "EC"
        Public PriceBarDurationID As Models.PriceBarDurationCommandIDs = Models.PriceBarDurationCommandIDs.Weekly
        Public ChartOptionsXML As String = ""
        Public ShowOpenPositions As Boolean = False
        Public ShowLegend As Boolean = False
        Public NumberOfBars As Integer = 150

        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)
            Dim frm As ProTrader.Forms.PTFormChartFX = CType(target, PTFormChartFX)
            frm.Symbol = Symbol
            frm.PriceBarDurationID = PriceBarDurationID
            frm.NumberOfBars = NumberOfBars
            ' An empty ChartOptionsXML means no options were stored. The record then adopts the
            ' form's current options instead of overwriting them, so a later IsEqual compares
            ' against what the form already shows.
            If ChartOptionsXML.Length = 0 Then
                ChartOptionsXML = frm.ChartOptionsXML
            Else
                frm.ChartOptionsXML = Me.ChartOptionsXML
            End If
            ' Each menu check is set first, and then the matching Set…Visibility method applies it
            ' to the chart.
            frm.ViewOpenPositionsPendingOrdersMenuItem.Checked = ShowOpenPositions
            frm.SetOpenPositionsPendingOrdersVisibility()

            frm.ViewLegendBoxMenuItem.Checked = ShowLegend
            frm.SetLegendVisibility()

        End Sub

        ''' <summary>
        ''' Captures every field that IsEqual compares, so a record taken from a form and compared
        ''' right away is equal unless the form changes in between.
        ''' </summary>
        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)
            Dim frm As ProTrader.Forms.PTFormChartFX = CType(source, PTFormChartFX)
            Symbol = frm.Symbol
            PriceBarDurationID = frm.PriceBarDurationID
            ChartOptionsXML = frm.ChartOptionsXML
            ShowOpenPositions = frm.ViewOpenPositionsPendingOrdersMenuItem.Checked
            ShowLegend = frm.ViewLegendBoxMenuItem.Checked
            NumberOfBars = frm.NumberOfBars
        End Sub

        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            '
            ' first compare the basic attributes, that are available in PTWorkspaceWindow
            '
            If MyBase.IsEqual(source) = False Then
                Return False
            End If
            '
            ' now compare the window specific objects
            '
            If TypeOf source Is ProTrader.Forms.PTFormChartFX Then
                Dim frm As PTFormChartFX = CType(source, PTFormChartFX)
                If Not (frm.Symbol = Symbol AndAlso
                        frm.PriceBarDurationID = PriceBarDurationID AndAlso
                        frm.ChartOptionsXML = ChartOptionsXML AndAlso
                        frm.ViewOpenPositionsPendingOrdersMenuItem.Checked = ShowOpenPositions AndAlso
                        frm.ViewLegendBoxMenuItem.Checked = ShowLegend AndAlso
                        frm.NumberOfBars = NumberOfBars
                        ) Then
                    Return False
                End If

            Else
                Return False
            End If

            Return True
        End Function

        Public Overrides ReadOnly Property IsWindowEnabled As Boolean
            Get
                ' CreateForm checks this first, so without rights to premium charts no chart form
                ' is created and CreateForm returns Nothing.
                Return ProTrader.Main.Main.ptApplication.CanViewPremiumCharts()
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Adds no fields or overrides; a chart station window keeps only the base position, size,
    ''' state and name.
    ''' </summary>
    Public Class PTWorkspaceWinChartStation
        Inherits PTWorkspaceWindow

    End Class
    ''' <summary>
    ''' Uses the same grid-and-account pattern as the summary records, for the closed and cancelled
    ''' positions form.
    ''' </summary>
    Public Class PTWorkspaceWinClosedCancelledPositons
        Inherits PTWorkspaceWindow

        Public xmlGrid As PTXmlGrid
        Public xmlAccount As PTXmlAccount

        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)
            Dim frm As PTFormClosedCancelledPositions = CType(target, PTFormClosedCancelledPositions)
            If Not Me.xmlAccount Is Nothing Then
                frm.AccountManager.Load(Me.xmlAccount)
            End If
            If Not Me.xmlGrid Is Nothing Then
                frm.PTClosedPositionsGridView.Load(xmlGrid)
            End If
        End Sub

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)
            If Me.xmlAccount Is Nothing Then
                Me.xmlAccount = New PTXmlAccount
            End If
            If Me.xmlGrid Is Nothing Then
                Me.xmlGrid = New PTXmlGrid
            End If
            Dim frm As PTFormClosedCancelledPositions = CType(source, PTFormClosedCancelledPositions)
            frm.PTClosedPositionsGridView.Save(xmlGrid)
            frm.AccountManager.Save(xmlAccount)
        End Sub

        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            '
            ' first compare the basic attributes, that are available in PTWorkspaceWindow
            '
            If MyBase.IsEqual(source) = False Then
                Return False
            End If
            '
            ' now compare the window specific objects
            '
            Dim frm As PTFormClosedCancelledPositions = CType(source, PTFormClosedCancelledPositions)
            ' Fresh snapshots keep the comparison from changing stored state. With no stored grid
            ' or account the windows differ.
            Dim xmlGrid As New PTXmlGrid
            frm.PTClosedPositionsGridView.Save(xmlGrid)
            If Me.xmlGrid Is Nothing OrElse Not Me.xmlGrid.IsEqual(xmlGrid) Then
                Return False
            End If
            Dim xmlAccount As New PTXmlAccount
            frm.AccountManager.Save(xmlAccount)
            Return Me.xmlAccount IsNot Nothing AndAlso Me.xmlAccount.IsEqual(xmlAccount)
        End Function
    End Class
    ''' <summary>
    ''' Keeps only the configuration form's grid layout.
    ''' </summary>
    Public Class PTWorkspaceWinConfiguration
        Inherits PTWorkspaceWindow
        Public xmlGrid As PTXmlGrid
        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)
            Dim frm As PTFormConfiguration = CType(target, PTFormConfiguration)
            If Not xmlGrid Is Nothing Then
                frm.PtGridView.Load(xmlGrid)
            End If
        End Sub

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)
            If xmlGrid Is Nothing Then
                xmlGrid = New PTXmlGrid
            End If
            Dim frm As PTFormConfiguration = CType(source, PTFormConfiguration)
            frm.PtGridView.Save(xmlGrid)
        End Sub

        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            '
            ' first compare the basic attributes, that are available in PTWorkspaceWindow
            '
            If MyBase.IsEqual(source) = False Then
                Return False
            End If
            '
            ' now compare the window specific objects
            '
            Dim frm As PTFormConfiguration = CType(source, PTFormConfiguration)
            ' There is no account to compare here, so a matching grid snapshot is enough for
            ' equality once the base check has passed.
            Dim xmlGrid As New PTXmlGrid
            frm.PtGridView.Save(xmlGrid)
            If Me.xmlGrid Is Nothing OrElse Not Me.xmlGrid.IsEqual(xmlGrid) Then
                Return False
            End If
            Return True
        End Function
    End Class
    ''' <summary>
    ''' Dealer cash summary record holding a grid layout only. Restore casts the form only when a
    ''' layout is stored.
    ''' </summary>
    Public Class PTWorkspaceWinDealerCashSummary
        Inherits PTWorkspaceWindow
        Public xmlGrid As PTXmlGrid

        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)
            If Not xmlGrid Is Nothing Then
                Dim frm As PTFormDealerCashSummary = CType(target, PTFormDealerCashSummary)
                frm.PTDealerCashSummaryGridView.Load(xmlGrid)
            End If
        End Sub

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)
            If xmlGrid Is Nothing Then
                xmlGrid = New PTXmlGrid
            End If
            Dim frm As PTFormDealerCashSummary = CType(source, PTFormDealerCashSummary)
            frm.PTDealerCashSummaryGridView.Save(xmlGrid)
        End Sub

        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            '
            ' first compare the basic attributes, that are available in PTWorkspaceWindow
            '
            If MyBase.IsEqual(source) = False Then
                Return False
            End If
            '
            ' now compare the window specific objects
            '
            Dim frm As PTFormDealerCashSummary = CType(source, PTFormDealerCashSummary)
            Dim xmlGrid As New PTXmlGrid
            frm.PTDealerCashSummaryGridView.Save(xmlGrid)
            If Me.xmlGrid Is Nothing OrElse Not Me.xmlGrid.IsEqual(xmlGrid) Then
                Return False
            End If
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Dealer option summary record; only the grid layout takes part in save, restore and
    ''' comparison.
    ''' </summary>
    Public Class PTWorkspaceWinDealerOptionSummary
        Inherits PTWorkspaceWindow
        Public xmlGrid As PTXmlGrid
        Public selectedTab As Integer

        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)
            If Not xmlGrid Is Nothing Then
                Dim frm As PTFormDealerOptionSummary = CType(target, PTFormDealerOptionSummary)
                frm.PTDealerOptionSummaryGridView.Load(xmlGrid)
            End If
        End Sub

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)
            If xmlGrid Is Nothing Then
                xmlGrid = New PTXmlGrid
            End If
            Dim frm As PTFormDealerOptionSummary = CType(source, PTFormDealerOptionSummary)
            frm.PTDealerOptionSummaryGridView.Save(xmlGrid)
        End Sub

        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            '
            ' first compare the basic attributes, that are available in PTWorkspaceWindow
            '
            If MyBase.IsEqual(source) = False Then
                Return False
            End If
            '
            ' now compare the window specific objects
            '
            Dim frm As PTFormDealerOptionSummary = CType(source, PTFormDealerOptionSummary)
            Dim xmlGrid As New PTXmlGrid
            frm.PTDealerOptionSummaryGridView.Save(xmlGrid)
            If Me.xmlGrid Is Nothing OrElse Not Me.xmlGrid.IsEqual(xmlGrid) Then
                Return False
            End If
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Dealer transaction listing record, tied to PTFormTransListing and its PtGridView.
    ''' </summary>
    Public Class PTWorkspaceWinDealerTransListing
        Inherits PTWorkspaceWindow
        Public xmlGrid As PTXmlGrid

        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)
            If Not xmlGrid Is Nothing Then
                Dim frm As PTFormTransListing = CType(target, PTFormTransListing)
                frm.PtGridView.Load(xmlGrid)
            End If
        End Sub

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)
            If xmlGrid Is Nothing Then
                xmlGrid = New PTXmlGrid
            End If
            Dim frm As PTFormTransListing = CType(source, PTFormTransListing)
            frm.PtGridView.Save(xmlGrid)
        End Sub

        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            '
            ' first compare the basic attributes, that are available in PTWorkspaceWindow
            '
            If MyBase.IsEqual(source) = False Then
                Return False
            End If
            '
            ' now compare the window specific objects
            '
            Dim frm As PTFormTransListing = CType(source, PTFormTransListing)
            Dim xmlGrid As New PTXmlGrid
            frm.PtGridView.Save(xmlGrid)
            If Me.xmlGrid Is Nothing OrElse Not Me.xmlGrid.IsEqual(xmlGrid) Then
                Return False
            End If
            Return True
        End Function
    End Class
End Namespace
