' Controls hosted in a dock supply their own caption text.
Namespace Controls
Public Interface IPTRadDockHostedControl
    Function CaptionText() As String
End Interface
End Namespace
