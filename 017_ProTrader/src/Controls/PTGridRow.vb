Namespace Controls
    ''' <summary>
    ''' Column name to cell: the match keys and new values handed to PTGridDEView.MergeData, and the
    ''' row copies returned by DataQueryRows. Values set through Item or Add are wrapped in a
    ''' PTGridCell unless they already are one.
    ''' </summary>
    Public Class PTGridRow
        Inherits Dictionary(Of String, PTGridCell)

        Default Public Shadows Property Item(ByVal columnName As String) As Object
            Get
                Return MyBase.Item(columnName)
            End Get
            Set(ByVal value As Object)
                MyBase.Item(columnName) = AsCell(value)
            End Set
        End Property

        Public Overloads Sub Add(ByVal columnName As String, ByVal value As Object)
            MyBase.Add(columnName, AsCell(value))
        End Sub

        Private Shared Function AsCell(ByVal value As Object) As PTGridCell
            Return If(TryCast(value, PTGridCell), New PTGridCell(value))
        End Function
    End Class
End Namespace
