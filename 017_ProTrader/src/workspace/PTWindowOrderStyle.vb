' Holds the colours and the single font used to draw an order window: gradients for open and close
' tickets, data displays, tabs and the contingent header, assorted borders, an order confirmation
' area, and four display flags. Initialize creates only the fields that are Nothing and keeps
' values already present. Reset calls Initialize first so every field exists before SetFrom writes
' the defaults back. Both methods list the same defaults in the same order, so a new colour field
' needs a line in each. A field left out of Initialize makes Reset throw a null reference.
Imports System.Drawing

Namespace workspace
Public Class PTWindowOrderStyle
    Implements IPTStyle

    ''' <summary>
    ''' The top and bottom fields come in pairs, one for each end of a gradient. The open-ticket and
    ''' close-ticket pairs both start from white and differ only in their bottom colour.
    ''' </summary>
    Public backColorOpenTicketTopGradientColor As PTXmlColor
    Public backColorOpenTicketBottomGradientColor As PTXmlColor
    Public backColorCloseTicketTopGradientColor As PTXmlColor
    Public backColorCloseTicketBottomGradientColor As PTXmlColor
    Public costSummaryPanelBackgroundColor As PTXmlColor
    Public costSummaryPanelBorderColor As PTXmlColor
    Public foreColorMainLabelText As PTXmlColor
    Public foreColorLegAnalyticsText As PTXmlColor
    Public backColorOrderControls As PTXmlColor
    Public backColorDataDisplayBorder As PTXmlColor
    Public backColorDataDisplayTopGradientColor As PTXmlColor
    Public backColorDataDisplayBottomGradientColor As PTXmlColor
    Public foreColorDataDisplayText As PTXmlColor
    Public backColorGroupBoxBorder As PTXmlColor
    Public backColorOuterBorder As PTXmlColor
    Public backColorTabPanelBorder As PTXmlColor
    Public backColorTabItemBorder As PTXmlColor
    Public backColorTabSelectedTopGradientColor As PTXmlColor
    Public backColorTabSelectedBottomGradientColor As PTXmlColor
    Public backColorTabUnselectedTopGradientColor As PTXmlColor
    Public backColorTabUnselectedBottomGradientColor As PTXmlColor
    Public contingentHeaderTopGradientColor As PTXmlColor
    Public contingentHeaderBottomGradientColor As PTXmlColor
    Public backColorAccountPanelBorder As PTXmlColor
    Public backColorIndicativeDepthButtonBorder As PTXmlColor
    'order confirmation
    Public backColorOrderConfirmation As PTXmlColor
    Public backColorOrderConfirmationDataBorder As PTXmlColor
    Public backColorOrderConfirmationDataList As PTXmlColor
    ''' <summary>
    ''' fontLabel is the only font in this class. Initialize makes its foreColor the same object as
    ''' foreColorLabel, so the two act as one colour.
    ''' </summary>
    Public fontLabel As PTXmlFont
    Public foreColorLabel As PTXmlColor
    'end order confirmation

    Public showDottedLine As Boolean
    ''' <summary>
    ''' Initialize never touches these flags. A new object keeps the field defaults until Reset:
    ''' showTradingImplications True and the other three False. Reset then sets showCommission to
    ''' True.
    ''' </summary>
    Public usePipsStyleForSellBuyButtons As Boolean
    Public showCommission As Boolean
    Public showTradingImplications As Boolean = True

    ''' <summary>
    ''' Each check is independent, so a partly filled style gets only its missing colours created,
    ''' using the defaults below.
    ''' </summary>
    Public Sub Initialize() Implements IPTStyle.Initialize
        If (backColorOpenTicketTopGradientColor Is Nothing) Then backColorOpenTicketTopGradientColor = New PTXmlColor(Color.White)
        If (backColorOpenTicketBottomGradientColor Is Nothing) Then backColorOpenTicketBottomGradientColor = New PTXmlColor(255, 240, 240, 240)
        If (backColorCloseTicketTopGradientColor Is Nothing) Then backColorCloseTicketTopGradientColor = New PTXmlColor(Color.White)
        If (backColorCloseTicketBottomGradientColor Is Nothing) Then backColorCloseTicketBottomGradientColor = New PTXmlColor(255, 207, 207, 207)
        If (costSummaryPanelBackgroundColor Is Nothing) Then costSummaryPanelBackgroundColor = New PTXmlColor(255, 255, 255, 113)
        If (costSummaryPanelBorderColor Is Nothing) Then costSummaryPanelBorderColor = New PTXmlColor(Color.Gray)
        If (foreColorMainLabelText Is Nothing) Then foreColorMainLabelText = New PTXmlColor(Color.Black)
        If (foreColorLegAnalyticsText Is Nothing) Then foreColorLegAnalyticsText = New PTXmlColor(Color.Navy)
        If (backColorOrderControls Is Nothing) Then backColorOrderControls = New PTXmlColor(255, 245, 245, 245)
        If (backColorDataDisplayBorder Is Nothing) Then backColorDataDisplayBorder = New PTXmlColor(Color.Black)
        If (backColorDataDisplayTopGradientColor Is Nothing) Then backColorDataDisplayTopGradientColor = New PTXmlColor(255, 245, 245, 245)
        If (backColorDataDisplayBottomGradientColor Is Nothing) Then backColorDataDisplayBottomGradientColor = New PTXmlColor(255, 211, 211, 211)
        If (foreColorDataDisplayText Is Nothing) Then foreColorDataDisplayText = New PTXmlColor(Color.Black)
        If (backColorGroupBoxBorder Is Nothing) Then backColorGroupBoxBorder = New PTXmlColor(255, 211, 211, 211)
        If (backColorOuterBorder Is Nothing) Then backColorOuterBorder = New PTXmlColor(255, 169, 169, 169)
        If (backColorTabPanelBorder Is Nothing) Then backColorTabPanelBorder = New PTXmlColor(255, 211, 211, 211)
        If (backColorTabItemBorder Is Nothing) Then backColorTabItemBorder = New PTXmlColor(Color.Gray)
        If (backColorTabSelectedTopGradientColor Is Nothing) Then backColorTabSelectedTopGradientColor = New PTXmlColor(Color.White)
        ' From here on the defaults are built with Color.FromArgb, where the first argument is
        ' alpha and 255 means fully opaque. For example, 255, 209, 209, 209 is an opaque gray with
        ' red, green and blue all at 209.
        If (backColorTabSelectedBottomGradientColor Is Nothing) Then backColorTabSelectedBottomGradientColor = New PTXmlColor(Color.FromArgb(255, 209, 209, 209))
        If (backColorTabUnselectedTopGradientColor Is Nothing) Then backColorTabUnselectedTopGradientColor = New PTXmlColor(Color.FromArgb(255, 224, 223, 227))
        ' The unselected tab uses the same colour for its top and bottom, so a gradient between
        ' them is flat.
        If (backColorTabUnselectedBottomGradientColor Is Nothing) Then backColorTabUnselectedBottomGradientColor = New PTXmlColor(Color.FromArgb(255, 224, 223, 227))
        If (contingentHeaderTopGradientColor Is Nothing) Then contingentHeaderTopGradientColor = New PTXmlColor(Color.FromArgb(255, 239, 239, 243))
        If (contingentHeaderBottomGradientColor Is Nothing) Then contingentHeaderBottomGradientColor = New PTXmlColor(Color.FromArgb(255, 210, 202, 216))
        If (backColorAccountPanelBorder Is Nothing) Then backColorAccountPanelBorder = New PTXmlColor(Color.DarkGray)
        If (backColorIndicativeDepthButtonBorder Is Nothing) Then backColorIndicativeDepthButtonBorder = New PTXmlColor(Color.FromArgb(255, 155, 177, 197))
        'order confirmation
        If (backColorOrderConfirmation Is Nothing) Then backColorOrderConfirmation = New PTXmlColor(Color.LightGray)
        If (backColorOrderConfirmationDataBorder Is Nothing) Then backColorOrderConfirmationDataBorder = New PTXmlColor(Color.FromArgb(255, 130, 135, 144))
        If (backColorOrderConfirmationDataList Is Nothing) Then backColorOrderConfirmationDataList = New PTXmlColor(Color.White)
        ' The label font is created as 9.75-point Arial only when it is missing. Its colour comes
        ' from foreColorLabel rather than being created on the font itself.
        If (fontLabel Is Nothing) Then
            fontLabel = New PTXmlFont
            fontLabel.SetFrom(New Font("Arial", 9.75))
        End If
        If (foreColorLabel Is Nothing) Then foreColorLabel = New PTXmlColor(Color.Black)
        ' This runs on every call and replaces whatever foreColor the font had with the
        ' foreColorLabel object, so the font's colour follows that field.
        fontLabel.foreColor = foreColorLabel
        'end order confirmation
    End Sub

    ''' <summary>
    ''' Apart from the four flags at the end, every line writes into an object that Initialize
    ''' guaranteed exists, using the same value Initialize would have created.
    ''' </summary>
    Public Sub Reset() Implements IPTStyle.Reset
        Me.Initialize()
        backColorOpenTicketTopGradientColor.SetFrom(Color.White)
        backColorOpenTicketBottomGradientColor.SetFrom(255, 240, 240, 240)
        backColorCloseTicketTopGradientColor.SetFrom(Color.White)
        backColorCloseTicketBottomGradientColor.SetFrom(255, 207, 207, 207)
        costSummaryPanelBackgroundColor.SetFrom(255, 255, 255, 113)
        costSummaryPanelBorderColor.SetFrom(Color.Gray)
        foreColorMainLabelText.SetFrom(Color.Black)
        foreColorLegAnalyticsText.SetFrom(Color.Navy)
        backColorOrderControls.SetFrom(255, 245, 245, 245)
        backColorDataDisplayBorder.SetFrom(Color.Black)
        backColorDataDisplayTopGradientColor.SetFrom(255, 245, 245, 245)
        backColorDataDisplayBottomGradientColor.SetFrom(255, 211, 211, 211)
        foreColorDataDisplayText.SetFrom(Color.Black)
        backColorGroupBoxBorder.SetFrom(255, 211, 211, 211)
        backColorOuterBorder.SetFrom(255, 169, 169, 169)
        backColorTabPanelBorder.SetFrom(255, 211, 211, 211)
        backColorTabItemBorder.SetFrom(Color.Gray)
        backColorTabSelectedTopGradientColor.SetFrom(Color.White)
        backColorTabSelectedBottomGradientColor.SetFrom(Color.FromArgb(255, 209, 209, 209))
        backColorTabUnselectedTopGradientColor.SetFrom(Color.FromArgb(255, 224, 223, 227))
        backColorTabUnselectedBottomGradientColor.SetFrom(Color.FromArgb(255, 224, 223, 227))
        contingentHeaderTopGradientColor.SetFrom(Color.FromArgb(255, 239, 239, 243))
        contingentHeaderBottomGradientColor.SetFrom(Color.FromArgb(255, 210, 202, 216))
        backColorAccountPanelBorder.SetFrom(Color.DarkGray)
        backColorIndicativeDepthButtonBorder.SetFrom(Color.FromArgb(255, 155, 177, 197))
        'order confirmation
        backColorOrderConfirmation.SetFrom(Color.LightGray)
        backColorOrderConfirmationDataBorder.SetFrom(Color.FromArgb(255, 130, 135, 144))
        backColorOrderConfirmationDataList.SetFrom(Color.White)
        ' After Initialize, fontLabel.foreColor and foreColorLabel refer to one object, so the
        ' SetFrom on foreColorLabel that follows also acts on the label font's colour.
        fontLabel.SetFrom(New Font("Arial", 9.75))
        foreColorLabel.SetFrom(Color.Black)
        'end order confirmation
        showDottedLine = False
        usePipsStyleForSellBuyButtons = False
        showCommission = True
        showTradingImplications = True
    End Sub
End Class
End Namespace
