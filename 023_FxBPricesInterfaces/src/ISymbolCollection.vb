Namespace FxBPricesInterfaces
    Public Interface ISymbolCollection
        Sub Add(ByVal Symbol As ISymbol)
        Function Count() As Integer
        Function ExportXML() As String
        Sub ImportXML(ByVal Xml As String)
        ''' <summary>
        ''' Item and Contains take an Object index. Count is a method here, not a property as on the
        ''' other collections.
        ''' </summary>
        Default ReadOnly Property Item(ByVal Index As Object) As ISymbol
        Function Contains(ByVal Index As Object) As Boolean
        Property XMLFormat As FxBXMLFormat
    End Interface
End Namespace
