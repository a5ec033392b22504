Option Strict On
Imports PTPresentation.ColorUtility
Imports Telerik.WinControls

Namespace workspace
    ''' <summary>
    ''' Fill and font settings for one state of an item. The value-type settings are Nullable so
    ''' that an unset value can be told apart from a real zero or the first enum member.
    ''' PTRadItemStyle.Initialize fills in whichever members are Nothing.
    ''' </summary>
    Public Class PTRadControlFillStyleData

        Public font As PTXmlFont
        Public backColor As PTXmlColor
        Public backColor2 As PTXmlColor
        Public backColor3 As PTXmlColor
        Public backColor4 As PTXmlColor
        Public gradientStyle As Nullable(Of GradientStyles)
        Public numberOfColors As Nullable(Of Integer)
        Public gradientAngle As Nullable(Of Single)
        ''' <summary>
        ''' These are fractions, not percents: the defaults run from 0.3 to 0.666.
        ''' </summary>
        Public gradientPercentage As Nullable(Of Single)
        Public gradientPercentage2 As Nullable(Of Single)
    End Class

    ''' <summary>
    ''' Holds only a single back colour, created on demand by Initialize.
    ''' </summary>
    Public Class PTRadTabStripStyle
        Implements IPTStyle

        Public backColor As PTXmlColor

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
            If backColor Is Nothing Then
                ' Reset repeats these four numbers, so change them together.
                backColor = New PTXmlColor(255, 224, 223, 227)
            End If
        End Sub

        ''' <summary>
        ''' Initialize runs first so backColor is never Nothing when SetFrom is called on it.
        ''' </summary>
        Public Sub Reset() Implements IPTStyle.Reset
            Initialize()
            backColor.SetFrom(255, 224, 223, 227)
        End Sub
    End Class


    ''' <summary>
    ''' Separate fill and font settings for the unselected and the selected state. Initialize
    ''' creates both containers and all of their members on demand.
    ''' </summary>
    Public Class PTRadItemStyle
        Implements IPTStyle

        Public unselectedStyle As PTRadControlFillStyleData
        Public selectedStyle As PTRadControlFillStyleData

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
            ' The container must exist before its members are checked, because every test that
            ' follows dereferences unselectedStyle.
            If unselectedStyle Is Nothing Then
                unselectedStyle = New PTRadControlFillStyleData()
            End If

            ' font is created here when it is Nothing, and its foreColor whenever that is
            ' Nothing.
            If unselectedStyle.font Is Nothing Then
                unselectedStyle.font = New PTXmlFont()
                ' Arial 8.25 pt regular. The Byte argument is the GDI character set, and False
                ' turns gdiVerticalFont off.
                unselectedStyle.font.SetFrom(New Font("Arial", 8.25, FontStyle.Regular, GraphicsUnit.Point, CType(1, Byte), False))
            End If
            If unselectedStyle.font.foreColor Is Nothing Then
                unselectedStyle.font.foreColor = New PTXmlColor(SystemColors.ControlText)
            End If
            If unselectedStyle.gradientStyle Is Nothing Then
                ' Unselected defaults to a solid fill and selected to a linear gradient. The two
                ' states also differ in their gradient percentages and in backColor3 and
                ' backColor4.
                unselectedStyle.gradientStyle = New Nullable(Of GradientStyles)(GradientStyles.Solid)
            End If
            If unselectedStyle.gradientAngle Is Nothing Then
                unselectedStyle.gradientAngle = New Nullable(Of Single)(90.0)
            End If
            If unselectedStyle.numberOfColors Is Nothing Then
                ' Two colours is the default, yet backColor3 and backColor4 below still get values
                ' so that every member has something to write to the workspace XML.
                unselectedStyle.numberOfColors = New Nullable(Of Integer)(2)
            End If
            If unselectedStyle.gradientPercentage Is Nothing Then
                unselectedStyle.gradientPercentage = New Nullable(Of Single)(0.5F)
            End If
            If unselectedStyle.gradientPercentage2 Is Nothing Then
                unselectedStyle.gradientPercentage2 = New Nullable(Of Single)(0.666F)
            End If
            If unselectedStyle.backColor Is Nothing Then
                unselectedStyle.backColor = New PTXmlColor(255, 224, 223, 227)
            End If
            If unselectedStyle.backColor2 Is Nothing Then
                unselectedStyle.backColor2 = New PTXmlColor(255, 249, 249, 249)
            End If
            If unselectedStyle.backColor3 Is Nothing Then
                unselectedStyle.backColor3 = New PTXmlColor(Color.Transparent)
            End If
            If unselectedStyle.backColor4 Is Nothing Then
                unselectedStyle.backColor4 = New PTXmlColor(Color.Transparent)
            End If

            If selectedStyle Is Nothing Then
                selectedStyle = New PTRadControlFillStyleData()
            End If
            If selectedStyle.font Is Nothing Then
                selectedStyle.font = New PTXmlFont()
                selectedStyle.font.SetFrom(New Font("Arial", 8.25, FontStyle.Regular, GraphicsUnit.Point, CType(1, Byte), False))
            End If
            If selectedStyle.font.foreColor Is Nothing Then
                selectedStyle.font.foreColor = New PTXmlColor(SystemColors.ControlText)
            End If
            If selectedStyle.gradientStyle Is Nothing Then
                selectedStyle.gradientStyle = New Nullable(Of GradientStyles)(GradientStyles.Linear)
            End If
            If selectedStyle.gradientAngle Is Nothing Then
                selectedStyle.gradientAngle = New Nullable(Of Single)(90.0)
            End If
            If selectedStyle.numberOfColors Is Nothing Then
                selectedStyle.numberOfColors = New Nullable(Of Integer)(2)
            End If
            If selectedStyle.gradientPercentage Is Nothing Then
                selectedStyle.gradientPercentage = New Nullable(Of Single)(0.3F)
            End If
            If selectedStyle.gradientPercentage2 Is Nothing Then
                selectedStyle.gradientPercentage2 = New Nullable(Of Single)(0.5F)
            End If
            If selectedStyle.backColor Is Nothing Then
                selectedStyle.backColor = New PTXmlColor(255, 224, 223, 227)
            End If
            If selectedStyle.backColor2 Is Nothing Then
                selectedStyle.backColor2 = New PTXmlColor(255, 249, 249, 249)
            End If
            If selectedStyle.backColor3 Is Nothing Then
                selectedStyle.backColor3 = New PTXmlColor(Color.WhiteSmoke)
            End If
            If selectedStyle.backColor4 Is Nothing Then
                selectedStyle.backColor4 = New PTXmlColor(255, 202, 202, 202)
            End If
        End Sub

        ''' <summary>
        ''' Restores both states. Initialize runs first so that both containers and every member
        ''' exist before SetFrom is called on them. The Nullable settings are reassigned outright,
        ''' while colours and fonts are updated through SetFrom on the existing objects. Every
        ''' default here repeats one in Initialize, so change both together.
        ''' </summary>
        Public Sub Reset() Implements IPTStyle.Reset
            Initialize()
            unselectedStyle.font.SetFrom(New Font("Arial", 8.25, FontStyle.Regular, GraphicsUnit.Point, CType(1, Byte), False))
            unselectedStyle.font.foreColor.SetFrom(SystemColors.ControlText)
            unselectedStyle.gradientStyle = New Nullable(Of GradientStyles)(GradientStyles.Solid)
            unselectedStyle.gradientAngle = New Nullable(Of Single)(90.0)
            unselectedStyle.numberOfColors = New Nullable(Of Integer)(2)
            unselectedStyle.gradientPercentage = New Nullable(Of Single)(0.5F)
            unselectedStyle.gradientPercentage2 = New Nullable(Of Single)(0.666F)
            unselectedStyle.backColor.SetFrom(255, 224, 223, 227)
            unselectedStyle.backColor2.SetFrom(255, 249, 249, 249)
            unselectedStyle.backColor3.SetFrom(Color.Transparent)
            unselectedStyle.backColor4.SetFrom(Color.Transparent)

            selectedStyle.font.SetFrom(New Font("Arial", 8.25, FontStyle.Regular, GraphicsUnit.Point, CType(1, Byte), False))
            selectedStyle.font.foreColor.SetFrom(SystemColors.ControlText)
            selectedStyle.gradientStyle = New Nullable(Of GradientStyles)(GradientStyles.Linear)
            selectedStyle.gradientAngle = New Nullable(Of Single)(90.0)
            selectedStyle.numberOfColors = New Nullable(Of Integer)(2)
            selectedStyle.gradientPercentage = New Nullable(Of Single)(0.3F)
            selectedStyle.gradientPercentage2 = New Nullable(Of Single)(0.5F)
            selectedStyle.backColor.SetFrom(255, 224, 223, 227)
            selectedStyle.backColor2.SetFrom(255, 249, 249, 249)
            selectedStyle.backColor3.SetFrom(Color.WhiteSmoke)
            selectedStyle.backColor4.SetFrom(255, 202, 202, 202)
        End Sub
    End Class

End Namespace
