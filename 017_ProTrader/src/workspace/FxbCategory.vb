' Categories that workspace items are grouped into; Unknown is zero.
Namespace workspace
Public Enum FxbCategory
    Unknown = 0
    Tool = 1
    Quote = 2
    Blotter = 3
    Chart = 4
    Trading = 5
End Enum

End Namespace
