' Style objects expose Reset and Initialize as separate entry points.
Namespace workspace
Public Interface IPTStyle
    Sub Reset()
    Sub Initialize()
End Interface

End Namespace
