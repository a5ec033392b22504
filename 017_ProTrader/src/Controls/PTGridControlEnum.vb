' Enumerations telling a grid how each column is shown and how its values are formatted.
Namespace Controls
''' <summary> column data type </summary>
Public Enum ptGridColumnType
    Normal = 0
    RichEdit = 1
    ProductCombobox = 2
    NotShownInGrid = 3
    ''' <summary>
    ''' Alias: NonDisplay has value 3, so it and NotShownInGrid compare equal and are
    ''' interchangeable.
    ''' </summary>
    NonDisplay = NotShownInGrid
    HigherLowerColorStyle = 4
    HigherLowerColorStyleAndLink = 5
    Link = 6
    Checkbox = 7
    NumericUpDown = 8
End Enum

Public Enum ptGridFormatType
    Normal = 0
    ResourceDisplayString = 1
    ResourceFormatString = 2
    ProductPriceString = 3
    StrikePriceString = 4
    NonPriceValueString = 5
    NonPriceValueStringWithCurrency = 6
    FixedFormatString = 7
    DecimalFormatFixed = 8
    DecimalFormatByIBTPosition = 9
    DateFormatWithShortDate = 10
    DateFormatShortTimeOnly = 11
End Enum

End Namespace
