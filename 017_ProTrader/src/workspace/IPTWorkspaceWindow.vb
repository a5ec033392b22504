' Workspace window item exposing form type, enabled state and a form factory.
Namespace workspace
Public Interface IPTWorkspaceWindow
    Inherits IPTWorkspaceItem(Of System.Windows.Forms.Form)
    ReadOnly Property IsWindowEnabled As Boolean
    ReadOnly Property FormType As Type
    Function CreateForm() As Form
End Interface
End Namespace
