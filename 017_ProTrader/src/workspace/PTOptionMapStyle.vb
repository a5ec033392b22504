' Holds the colors and the single font for an option map view, with built-in defaults. Initialize
' fills in a default only for each field that is still Nothing, so values that were already set,
' such as ones loaded from a saved workspace, are kept. Reset calls Initialize first so that every
' field exists, then writes every default back through SetFrom on the existing objects instead of
' assigning new ones. Each default appears twice, once in each method, so changing one means
' editing both places to keep them the same.
Option Strict On
Imports PTPresentation.ColorUtility

Namespace workspace
    ''' <summary>
    ''' Its state is 28 public fields: 27 PTXmlColor values and one PTXmlFont, all Nothing until
    ''' Initialize or outside code sets them. Initialize and Reset each handle all 28.
    ''' </summary>
    Public Class PTOptionMapStyle
        Implements IPTStyle

        Public backgroundTopGradientColor As PTXmlColor
        Public backgroundBottomGradientColor As PTXmlColor
        Public gridForegroundColor As PTXmlColor
        Public gridBackgroundColor As PTXmlColor
        Public gridColumnBackgroundColor As PTXmlColor
        Public gridCellHeaderForegroundColor As PTXmlColor
        Public gridCellHeader2ForegroundColor As PTXmlColor
        Public headerRowForegroundColor As PTXmlColor
        Public headerRowBackgroundColor As PTXmlColor
        Public headerCellForegroundColor As PTXmlColor
        Public headerCellBackgroundColor As PTXmlColor
        Public rowForegroundColor As PTXmlColor
        Public rowBackgroundColor As PTXmlColor
        Public rowBorderColor As PTXmlColor
        Public cellForegroundColor As PTXmlColor
        Public cellBackgroundColor As PTXmlColor
        Public cellMainTextColor As PTXmlColor
        Public productTextForegroundColor As PTXmlColor
        Public openPositionsCheckBoxForegroundColor As PTXmlColor
        Public openPositionsCheckBoxBackgroundColor As PTXmlColor
        Public pendingOrdersCheckBoxForegroundColor As PTXmlColor
        Public pendingOrdersCheckBoxBackgroundColor As PTXmlColor
        Public axesCheckBoxForegroundColor As PTXmlColor
        Public axesCheckBoxBackgroundColor As PTXmlColor
        Public useMidpointCheckBoxForegroundColor As PTXmlColor
        Public useMidpointCheckBoxBackgroundColor As PTXmlColor
        Public orderStatusBorderColor As PTXmlColor
        ''' <summary>
        ''' The only font in the style group. Every other field is a color.
        ''' </summary>
        Public textBlock As PTXmlFont

        ''' <summary>
        ''' Inilializes style group with default values if it is not initialized
        ''' </summary>
        ''' <remarks>
        ''' Controls using this style group may not set property value to the style group associated with user control.
        ''' Those properties are drawn with values from control's theme and style group is never involved in drawing operation.
        ''' As a result we should not rely on style group values if those cannot be set.
        ''' All properties in this style group should be set in this method to default values. Otherwise complicated logic should be written
        ''' to save them to XML stream in Workspace.
        ''' </remarks>
        Public Sub Initialize() Implements IPTStyle.Initialize

            ' Every field is checked on its own, so a partly filled style keeps the fields it has
            ' and gains defaults only for the gaps. For example, if only rowBorderColor was set
            ' beforehand, it stays as it was and the other 27 fields get their defaults.
            If textBlock Is Nothing Then
                ' The PTXmlFont starts out empty and then takes its values from a Tahoma 9.25 Font
                ' through SetFrom. Reset rebuilds it the same way.
                textBlock = New PTXmlFont
                textBlock.SetFrom(New Font("Tahoma", 9.25))
            End If

            ' The background defaults run from White at the top to WhiteSmoke at the bottom.
            If backgroundTopGradientColor Is Nothing Then
                backgroundTopGradientColor = New PTXmlColor(Color.White)
            End If
            If backgroundBottomGradientColor Is Nothing Then
                backgroundBottomGradientColor = New PTXmlColor(Color.WhiteSmoke)
            End If
            If gridForegroundColor Is Nothing Then
                gridForegroundColor = New PTXmlColor(Color.White)
            End If
            ' The grid, header, row and cell defaults pair White foregrounds with Black
            ' backgrounds. The exceptions are rowBorderColor and cellMainTextColor.
            If gridBackgroundColor Is Nothing Then
                gridBackgroundColor = New PTXmlColor(Color.Black)
            End If
            If gridColumnBackgroundColor Is Nothing Then
                gridColumnBackgroundColor = New PTXmlColor(Color.Black)
            End If
            If gridCellHeaderForegroundColor Is Nothing Then
                gridCellHeaderForegroundColor = New PTXmlColor(Color.White)
            End If
            If gridCellHeader2ForegroundColor Is Nothing Then
                gridCellHeader2ForegroundColor = New PTXmlColor(Color.White)
            End If
            If headerRowForegroundColor Is Nothing Then
                headerRowForegroundColor = New PTXmlColor(Color.White)
            End If
            If headerRowBackgroundColor Is Nothing Then
                headerRowBackgroundColor = New PTXmlColor(Color.Black)
            End If
            If headerCellForegroundColor Is Nothing Then
                headerCellForegroundColor = New PTXmlColor(Color.White)
            End If
            If headerCellBackgroundColor Is Nothing Then
                headerCellBackgroundColor = New PTXmlColor(Color.Black)
            End If
            If rowForegroundColor Is Nothing Then
                rowForegroundColor = New PTXmlColor(Color.White)
            End If
            If rowBackgroundColor Is Nothing Then
                rowBackgroundColor = New PTXmlColor(Color.Black)
            End If
            If rowBorderColor Is Nothing Then
                ' rowBorderColor is the only default in this file given as four numbers instead of
                ' a named color. Reset passes the same four numbers to SetFrom, and the two calls
                ' must stay identical.
                rowBorderColor = New PTXmlColor(255, 179, 179, 179)
            End If
            If cellForegroundColor Is Nothing Then
                cellForegroundColor = New PTXmlColor(Color.White)
            End If
            If cellBackgroundColor Is Nothing Then
                cellBackgroundColor = New PTXmlColor(Color.Black)
            End If
            If cellMainTextColor Is Nothing Then
                cellMainTextColor = New PTXmlColor(Color.DarkGreen)
            End If
            If productTextForegroundColor Is Nothing Then
                productTextForegroundColor = New PTXmlColor(Color.Black)
            End If
            ' Every checkbox color is defaulted separately, even where the values repeat. For
            ' example, axesCheckBox uses Gold for both foreground and background, while
            ' openPositions uses Gold on LawnGreen.
            If openPositionsCheckBoxForegroundColor Is Nothing Then
                openPositionsCheckBoxForegroundColor = New PTXmlColor(Color.Gold)
            End If
            If openPositionsCheckBoxBackgroundColor Is Nothing Then
                openPositionsCheckBoxBackgroundColor = New PTXmlColor(Color.LawnGreen)
            End If
            If pendingOrdersCheckBoxForegroundColor Is Nothing Then
                pendingOrdersCheckBoxForegroundColor = New PTXmlColor(Color.Gold)
            End If
            If pendingOrdersCheckBoxBackgroundColor Is Nothing Then
                pendingOrdersCheckBoxBackgroundColor = New PTXmlColor(Color.Aqua)
            End If
            If axesCheckBoxForegroundColor Is Nothing Then
                axesCheckBoxForegroundColor = New PTXmlColor(Color.Gold)
            End If
            If axesCheckBoxBackgroundColor Is Nothing Then
                axesCheckBoxBackgroundColor = New PTXmlColor(Color.Gold)
            End If
            If useMidpointCheckBoxForegroundColor Is Nothing Then
                useMidpointCheckBoxForegroundColor = New PTXmlColor(Color.Black)
            End If
            If useMidpointCheckBoxBackgroundColor Is Nothing Then
                useMidpointCheckBoxBackgroundColor = New PTXmlColor(Color.LawnGreen)
            End If
            If orderStatusBorderColor Is Nothing Then
                orderStatusBorderColor = New PTXmlColor(Color.DarkGray)
            End If
        End Sub

        ''' <summary>
        ''' Reset brings every field back to its default, whatever it held before. This includes
        ''' fields that Initialize creates during the same call, which then receive the same value a
        ''' second time.
        ''' </summary>
        Public Sub Reset() Implements IPTStyle.Reset
            ' This call must come first. Without it, any field that is still Nothing, as in a
            ' style that was never initialized, would throw a NullReferenceException on the
            ' SetFrom calls below.
            Initialize()
            ' A new Font is created on every Reset and copied into the existing textBlock, so the
            ' textBlock object itself is kept.
            textBlock.SetFrom(New Font("Tahoma", 9.25))
            backgroundTopGradientColor.SetFrom(Color.White)
            backgroundBottomGradientColor.SetFrom(Color.WhiteSmoke)
            gridForegroundColor.SetFrom(Color.White)
            gridBackgroundColor.SetFrom(Color.Black)
            gridColumnBackgroundColor.SetFrom(Color.Black)
            gridCellHeaderForegroundColor.SetFrom(Color.White)
            gridCellHeader2ForegroundColor.SetFrom(Color.White)
            headerRowForegroundColor.SetFrom(Color.White)
            headerRowBackgroundColor.SetFrom(Color.Black)
            headerCellForegroundColor.SetFrom(Color.White)
            headerCellBackgroundColor.SetFrom(Color.Black)
            rowForegroundColor.SetFrom(Color.White)
            rowBackgroundColor.SetFrom(Color.Black)
            rowBorderColor.SetFrom(255, 179, 179, 179)
            cellForegroundColor.SetFrom(Color.White)
            cellBackgroundColor.SetFrom(Color.Black)
            cellMainTextColor.SetFrom(Color.DarkGreen)
            productTextForegroundColor.SetFrom(Color.Black)
            openPositionsCheckBoxForegroundColor.SetFrom(Color.Gold)
            openPositionsCheckBoxBackgroundColor.SetFrom(Color.LawnGreen)
            pendingOrdersCheckBoxForegroundColor.SetFrom(Color.Gold)
            pendingOrdersCheckBoxBackgroundColor.SetFrom(Color.Aqua)
            axesCheckBoxForegroundColor.SetFrom(Color.Gold)
            axesCheckBoxBackgroundColor.SetFrom(Color.Gold)
            useMidpointCheckBoxForegroundColor.SetFrom(Color.Black)
            useMidpointCheckBoxBackgroundColor.SetFrom(Color.LawnGreen)
            ' orderStatusBorderColor is the last of the 28 fields. If a field is added to this
            ' class, it needs both a Nothing check in Initialize and a SetFrom call here.
            ' Otherwise Reset either skips it or throws when the field is Nothing.
            orderStatusBorderColor.SetFrom(Color.DarkGray)
        End Sub
    End Class
End Namespace
