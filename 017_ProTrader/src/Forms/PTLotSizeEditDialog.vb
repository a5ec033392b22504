Namespace Forms
''' <summary>
''' Lot size list editing. The factory presets are the lot sizes offered while the account has
''' saved none.
''' </summary>
Public Class PTLotSizeEditDialog
    Inherits PTForm

    Public Enum LotSizeFactoryPresets As UInteger
        Lots1 = 1
        Lots2 = 2
        Lots5 = 5
        Lots10 = 10
        Lots20 = 20
        Lots50 = 50
        Lots100 = 100
    End Enum
End Class
End Namespace
