Namespace Controls
    ''' <summary>Rows copied out of a grid's table by PTGridDEBandedGridViewBase.DataQueryRows.</summary>
    Public Class PTGridTable
        Inherits List(Of PTGridRow)
    End Class
End Namespace
