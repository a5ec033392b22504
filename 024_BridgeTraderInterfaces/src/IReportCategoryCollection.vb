Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Index is typed Object, so any value compiles; which keys are accepted is left to the
    ''' implementation. Count is a method, not a property.
    ''' </summary>
    Public Interface IReportCategoryCollection
        Function Count() As Integer
        Default ReadOnly Property Item(ByVal Index As Object) As IReportCategory
    End Interface
End Namespace
