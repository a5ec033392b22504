' Holds a grid's columns, rows and filter text, and compares two grids value by value.
Namespace workspace
Public Class PTXmlGrid
    Public columns As PTXmlGridColumns = New PTXmlGridColumns
    Public rows As PTXmlGridRows = New PTXmlGridRows
    Public filterString As String = ""

    ''' <summary>
    ''' IsEqual starts True and stays so unless a check fails; counts go first so the index loops
    ''' stay within the other grid's lists.
    ''' </summary>
    Public Function IsEqual(ByRef xmlGrid As PTXmlGrid) As Boolean
        IsEqual = True
        If (Me.columns.Items.Count <> xmlGrid.columns.Items.Count) Then Return False

        If (Me.rows.Items.Count <> xmlGrid.rows.Items.Count) Then Return False

        ' Compares by position, so reordered but identical columns count as unequal.
        For Each i As Integer In Enumerable.Range(0, Me.columns.Items.Count)
            Dim col = CType(Me.columns.Items.Item(i), PTXmlGridColumn)
            Dim col2 = CType(xmlGrid.columns.Items.Item(i), PTXmlGridColumn)
            If Not col.IsEqual(col2) Then
                Return False
            End If
        Next
        For Each i As Integer In Enumerable.Range(0, Me.rows.Items.Count)
            Dim row = CType(Me.rows.Items.Item(i), PTXmlGridRow)
            Dim row2 = CType(xmlGrid.rows.Items.Item(i), PTXmlGridRow)
            If Not row.IsEqual(row2) Then
                Return False
            End If
        Next
        ' Case-sensitive ordinal check: "a" versus "A" returns False.
        If (Not String.Equals(Me.filterString, xmlGrid.filterString)) Then
            Return False
        End If

    End Function

End Class

End Namespace
