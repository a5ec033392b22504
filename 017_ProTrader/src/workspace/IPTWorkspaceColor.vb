' Workspace colour item, convertible to Color and settable from ARGB bytes.
Namespace workspace
Public Interface IPTWorkspaceColor
    Inherits IPTWorkspaceItem(Of System.Drawing.Color)
    Function ToColor() As Color
    Overloads Sub SetFrom(alpha As Byte, red As Byte, green As Byte, blue As Byte)
End Interface
End Namespace
