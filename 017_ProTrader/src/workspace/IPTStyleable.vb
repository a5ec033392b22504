' Holds the XML-serializable appearance settings for windows, grids and the prices view, with each
' class implementing IPTStyle through the same two-step contract. Initialize fills only fields
' that are still Nothing, so values read back from XML survive and absent ones get defaults. Reset
' first calls Initialize so every field exists, then writes the same defaults over the current
' values. The default literals appear in both methods, so a changed default has to be edited in
' both places to keep a fresh style and a reset style identical.
Imports System.Drawing
Imports System.Xml.Serialization
Imports PTPresentation

Namespace workspace

    Public Class PTWindowStyle
        Implements IPTStyle

        ''' <summary>
        ''' Public fields are what XmlSerializer reads and writes; any that are missing from the
        ''' stored XML stay Nothing until Initialize runs.
        ''' </summary>
        Public font As PTXmlFont
        Public backColor As PTXmlColor
        Public buttonBackColor As PTXmlColor
        ''' <summary>
        ''' Initialize does not touch these four flags, so a style that is only initialized keeps
        ''' the Boolean default False for each until Reset sets them to True.
        ''' </summary>
        Public minimizeBox As Boolean
        Public maximizeBox As Boolean
        Public useLookAndFeel As Boolean
        Public toolBorder As Boolean

        ''' <summary>
        ''' Can be called repeatedly, because each step checks for Nothing and leaves existing
        ''' objects and their values alone. The font's fore colour is checked on its own because a
        ''' loaded font can arrive without one.
        ''' </summary>
        Sub Initialize() Implements IPTStyle.Initialize

            If font Is Nothing Then
                font = New PTXmlFont
                font.SetFrom(New Font("Microsoft Sans Serif", 8.25F))
            End If

            If font.foreColor Is Nothing Then font.foreColor = New PTXmlColor(SystemColors.ControlText)
            If backColor Is Nothing Then backColor = New PTXmlColor(SystemColors.Control)
            If buttonBackColor Is Nothing Then buttonBackColor = New PTXmlColor(SystemColors.Control)

        End Sub

        Sub Reset() Implements IPTStyle.Reset
            ' Initialize must run first; without it the SetFrom calls below would dereference
            ' Nothing on a style that was never initialized or was loaded with fields missing.
            Initialize()
            font.SetFrom(New Font("Microsoft Sans Serif", 8.25F))
            font.foreColor.SetFrom(SystemColors.ControlText)
            backColor.SetFrom(SystemColors.Control)
            buttonBackColor.SetFrom(SystemColors.Control)
            minimizeBox = True
            maximizeBox = True
            toolBorder = True
            useLookAndFeel = True
        End Sub

    End Class

    Public Class PTGridStyle
        Implements IPTStyle

        Public fontHeader As PTXmlFont
        Public fontRow As PTXmlFont
        Public backColorHeaderTop As PTXmlColor
        Public backColorHeaderMiddle As PTXmlColor
        Public backColorHeaderBottom As PTXmlColor
        Public backColorEvenRowTop As PTXmlColor
        Public backColorEvenRowBottom As PTXmlColor
        Public backColorOddRowTop As PTXmlColor
        Public backColorOddRowBottom As PTXmlColor
        Public mouseOverHighlightColorTop As PTXmlColor
        Public mouseOverHighlightColorMiddle As PTXmlColor
        Public mouseOverHighlightColorBottom As PTXmlColor
        Public ATMRowColor As PTXmlColor
        Public backColorEmpty As PTXmlColor

        ''' <summary>
        ''' A single constant shared by the header and row fonts in both Initialize and Reset.
        ''' </summary>
        Private Const mDefaultFontSize As Single = 8.25F

        ''' <summary>
        ''' Exposes the constant to callers, while XmlIgnore keeps it out of the serialized style.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property defaultFontSize As Single
            Get
                Return mDefaultFontSize
            End Get
        End Property

        ''' <summary>
        ''' Fields are filled one by one, so a partly stored grid style keeps the values it has and
        ''' gets defaults only for the rest.
        ''' </summary>
        Sub Initialize() Implements IPTStyle.Initialize

            If fontHeader Is Nothing Then
                fontHeader = New PTXmlFont
                fontHeader.SetFrom(New Font("Arial", mDefaultFontSize))
            End If
            ' A loaded font keeps the colour it came with; one that came without gets the default,
            ' since Reset calls SetFrom on it.
            If fontHeader.foreColor Is Nothing Then fontHeader.foreColor = New PTXmlColor(Color.Black)

            If fontRow Is Nothing Then
                fontRow = New PTXmlFont
                fontRow.SetFrom(New Font("Arial", mDefaultFontSize))
            End If
            If fontRow.foreColor Is Nothing Then fontRow.foreColor = New PTXmlColor(Color.Black)

            ' These four-argument colours must match the SetFrom calls in Reset value for value,
            ' because Reset relies on Initialize only to create the objects and then writes the
            ' values again.
            If backColorHeaderTop Is Nothing Then backColorHeaderTop = New PTXmlColor(255, 211, 211, 211)
            If backColorHeaderMiddle Is Nothing Then backColorHeaderMiddle = New PTXmlColor(Color.White)
            If backColorHeaderBottom Is Nothing Then backColorHeaderBottom = New PTXmlColor(255, 211, 211, 211)
            If backColorEvenRowTop Is Nothing Then backColorEvenRowTop = New PTXmlColor(255, 225, 225, 225)
            If backColorEvenRowBottom Is Nothing Then backColorEvenRowBottom = New PTXmlColor(Color.White)
            If backColorOddRowTop Is Nothing Then backColorOddRowTop = New PTXmlColor(255, 216, 230, 216)
            If backColorOddRowBottom Is Nothing Then backColorOddRowBottom = New PTXmlColor(255, 240, 255, 240)
            If mouseOverHighlightColorTop Is Nothing Then mouseOverHighlightColorTop = New PTXmlColor(255, 253, 248, 225)
            If mouseOverHighlightColorMiddle Is Nothing Then mouseOverHighlightColorMiddle = New PTXmlColor(255, 253, 248, 225)
            If mouseOverHighlightColorBottom Is Nothing Then mouseOverHighlightColorBottom = New PTXmlColor(255, 253, 232, 172)
            If ATMRowColor Is Nothing Then ATMRowColor = New PTXmlColor(Color.Blue)
            If backColorEmpty Is Nothing Then backColorEmpty = New PTXmlColor(Color.White)

        End Sub

        Sub Reset() Implements IPTStyle.Reset

            Initialize()

            ' The Initialize call above guarantees every field is non-Nothing, so each default is
            ' written over whatever was loaded, including the fore colours of both fonts.
            fontHeader.SetFrom(New Font("Arial", mDefaultFontSize))
            fontHeader.foreColor.SetFrom(Color.Black)
            fontRow.SetFrom(New Font("Arial", mDefaultFontSize))
            fontRow.foreColor.SetFrom(Color.Black)

            backColorHeaderTop.SetFrom(255, 211, 211, 211)
            backColorHeaderMiddle.SetFrom(Color.White)
            backColorHeaderBottom.SetFrom(255, 211, 211, 211)
            backColorEvenRowTop.SetFrom(255, 225, 225, 225)
            backColorEvenRowBottom.SetFrom(Color.White)
            backColorOddRowTop.SetFrom(255, 216, 230, 216)
            backColorOddRowBottom.SetFrom(255, 240, 255, 240)
            mouseOverHighlightColorTop.SetFrom(255, 253, 248, 225)
            mouseOverHighlightColorMiddle.SetFrom(255, 253, 248, 225)
            mouseOverHighlightColorBottom.SetFrom(255, 253, 232, 172)
            ATMRowColor.SetFrom(Color.Blue)
            backColorEmpty.SetFrom(Color.White)

        End Sub

    End Class

    Public Class PTPricesViewStyle
        Implements IPTStyle

        Public instrumentLabelFont As PTXmlFont
        Public instrumentItemFont As PTXmlFont
        Public overlayTextFont As PTXmlFont
        Public quoteViewBackgroundColor As PTXmlColor
        Public instrumentFinderBackgroundColor As PTXmlColor
        Public expanderBackgroundColor As PTXmlColor
        Public instrumentBackgroundColor As PTXmlColor
        Public overlayGlowColor As PTXmlColor

        ''' <summary>
        ''' Unlike the other styles, a new font here gets only a family name and a fore colour; its
        ''' other properties keep whatever PTXmlFont starts with.
        ''' </summary>
        Sub Initialize() Implements IPTStyle.Initialize

            If quoteViewBackgroundColor Is Nothing Then quoteViewBackgroundColor = New PTXmlColor(Color.AliceBlue)
            If instrumentFinderBackgroundColor Is Nothing Then instrumentFinderBackgroundColor = New PTXmlColor(Color.LightGray)
            If expanderBackgroundColor Is Nothing Then expanderBackgroundColor = New PTXmlColor(SystemColors.Control)
            If instrumentBackgroundColor Is Nothing Then instrumentBackgroundColor = New PTXmlColor(Color.White)
            If overlayGlowColor Is Nothing Then overlayGlowColor = New PTXmlColor(Color.Yellow)

            If instrumentLabelFont Is Nothing Then
                instrumentLabelFont = New PTXmlFont
                instrumentLabelFont.fontFamily = "Tahoma"
                instrumentLabelFont.foreColor = New PTXmlColor(Color.Black)
            End If

            If instrumentItemFont Is Nothing Then
                instrumentItemFont = New PTXmlFont
                instrumentItemFont.fontFamily = "Tahoma"
                instrumentItemFont.foreColor = New PTXmlColor(Color.Black)
            End If

            If overlayTextFont Is Nothing Then
                overlayTextFont = New PTXmlFont
                overlayTextFont.fontFamily = "Tahoma"
                overlayTextFont.foreColor = New PTXmlColor(Color.Black)
            End If

        End Sub

        Sub Reset() Implements IPTStyle.Reset

            Initialize()

            ' Background colours are rewritten through SetFrom on the existing objects, while the
            ' three font fore colours below are replaced by new PTXmlColor instances on each
            ' reset.
            quoteViewBackgroundColor.SetFrom(Color.AliceBlue)
            instrumentFinderBackgroundColor.SetFrom(Color.LightGray)
            expanderBackgroundColor.SetFrom(SystemColors.Control)
            instrumentBackgroundColor.SetFrom(Color.White)
            overlayGlowColor.SetFrom(Color.Yellow)

            ' Only the family and fore colour are reset; any other font property set earlier is
            ' not touched here.
            instrumentLabelFont.fontFamily = "Tahoma"
            instrumentLabelFont.foreColor = New PTXmlColor(Color.Black)

            instrumentItemFont.fontFamily = "Tahoma"
            instrumentItemFont.foreColor = New PTXmlColor(Color.Black)

            overlayTextFont.fontFamily = "Tahoma"
            overlayTextFont.foreColor = New PTXmlColor(Color.Black)

        End Sub

    End Class

End Namespace
