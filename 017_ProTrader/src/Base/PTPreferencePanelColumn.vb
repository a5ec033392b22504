' Horizontal placement of one preference-panel column: left offset and width.
Namespace Base
Public Structure PTPreferencePanelColumn
    Public left As Integer
    Public width As Integer
End Structure

End Namespace
