Imports DevExpress.XtraGrid.Columns

Namespace Controls
    ''' <summary>The link cell the user clicked: its row handle and column.</summary>
    Public Class LinkCellEventArgs
        Inherits EventArgs

        Public rowHandle As Integer
        Public col As GridColumn

        Public Sub New(ByVal rowHandle As Integer, ByVal col As GridColumn)
            Me.rowHandle = rowHandle
            Me.col = col
        End Sub
    End Class
End Namespace
