' Declares the string-keyed dictionary of days, with data contract names that fix the element
' names it reads and writes when serialized.
Imports System.Runtime.Serialization

Namespace FxBPrices
Partial Public Class CFXDays
    <CollectionDataContract(Name:="Days", ItemName:="e", KeyName:="k", ValueName:="d")> _
    Public Class CFXDaysCollection
        Inherits Dictionary(Of String, CFXDay)
    End Class

End Class
End Namespace
