' Keeps a lock-guarded collection of symbol objects, looked up by short name, by long name or by
' an integer position. Add fills three structures: a short-name table of symbols, a
' long-name-to-short-name table, and an ordered list of short names whose slot 0 is a placeholder.
' Item and Contains turn their argument into a short name through GetIdx. ExportXML writes the
' listed symbols in list order. ImportXML reads the format from the root, rebuilds all three
' structures and then adds each child node through Add.
Option Strict On
Option Explicit On

Namespace FxBPrices
    Public Class CSymbolCollection
        Implements FxBPricesInterfaces.ISymbolCollection
        ''' <summary>
        ''' Short names in the order they were added, giving positions that start at 1; only symbols
        ''' with a non-empty long name are listed.
        ''' </summary>
        Private listSymbolTranslate As ArrayList
        Private NameToSymbol As Hashtable
        Private LongNameToSymbol As Hashtable
        Private FFxBXMLFormat As FxBPricesInterfaces.FxBXMLFormat
        Private lock As New Object


        Sub New()
            listSymbolTranslate = New ArrayList
            NameToSymbol = New Hashtable
            LongNameToSymbol = New Hashtable
            ' Placeholder in slot 0, so position 1 is the first listed symbol; ExportXML skips it
            ' by starting at 1.
            listSymbolTranslate.Add(vbNullString)
        End Sub

        Private Sub ISymbolCollection_Add(ByVal Symbol As FxBPricesInterfaces.ISymbol) Implements FxBPricesInterfaces.ISymbolCollection.Add
            SyncLock lock
                ' A second symbol with the same short name replaces the first one in this table.
                Me.NameToSymbol(Symbol.Symbol) = Symbol

                If Len(Symbol.SymbolLongName) > 0 Then
                    ' A repeated short name keeps its first position and its first long-name
                    ' mapping.
                    If Not Me.listSymbolTranslate.Contains(Symbol.Symbol) Then
                        Me.listSymbolTranslate.Add(Symbol.Symbol)
                        Me.LongNameToSymbol(Symbol.SymbolLongName) = Symbol.Symbol
                    End If
                End If
            End SyncLock
        End Sub

        Private Function ISymbolCollection_Count() As Integer Implements FxBPricesInterfaces.ISymbolCollection.Count
            SyncLock Me.lock
                ' Counts every symbol, including those without a long name, so it can exceed the
                ' number of positions: three symbols, one unnamed, give Count 3 but positions 1
                ' and 2 only.
                ISymbolCollection_Count = Me.NameToSymbol.Count
            End SyncLock
        End Function

        Private Function ISymbolCollection_ExportXML() As String Implements FxBPricesInterfaces.ISymbolCollection.ExportXML
            Dim document As New Xml.XmlDocument
            Dim root As Xml.XmlNode
            Dim Symbol As CSymbol
            root = modSharedFunctions.CreateElement(document, modSharedFunctions.csSymbolCollection)

            SyncLock Me.lock
                ' Writes only listed symbols, so a symbol without a long name is left out of the
                ' export.
                For i As Integer = 1 To Me.listSymbolTranslate.Count - 1
                    Symbol = CType(Me.NameToSymbol(CStr(Me.listSymbolTranslate.Item(i))), CSymbol)

                    ' Each symbol takes the collection's current format before it builds its node.
                    DirectCast(Symbol, FxBPricesInterfaces.ISymbol).XMLFormat = Me.FFxBXMLFormat
                    root.AppendChild(Symbol.BuildXmlNode(document))
                Next
            End SyncLock

            document.AppendChild(root)

            Return document.OuterXml
        End Function

        Private Sub ISymbolCollection_ImportXML(ByVal Xml As String) Implements FxBPricesInterfaces.ISymbolCollection.ImportXML
            Dim document As New Xml.XmlDocument
            Dim node As Xml.XmlNode
            Dim root As Xml.XmlNode
            Dim i As Int16
            Dim Symbol As FxBPricesInterfaces.ISymbol

            document.LoadXml(Xml)

            If document.ChildNodes.Count > 0 Then
                root = document.DocumentElement

                If root.Attributes.Count > 0 Then
                    ' The root's first attribute, read as an integer, sets the format used by
                    ' later exports.
                    Me.ISymbolCollection_XMLFormat = CType(CInt(root.Attributes.Item(0).Value), FxBPricesInterfaces.FxBXMLFormat)
                End If
            Else
                root = Nothing
                If Len(Xml) > 0 Then
                End If
            End If

            SyncLock Me.lock
            ' The old tables are discarded even when the document has no root, which leaves the
            ' collection empty.
            Me.NameToSymbol = New Hashtable
            Me.LongNameToSymbol = New Hashtable
            Me.listSymbolTranslate = New ArrayList
            Me.listSymbolTranslate.Add(vbNullString)
            If Not root Is Nothing Then
                ' The Int16 counter limits the loop to child counts that fit in an Int16.
                For i = 0 To CType(root.ChildNodes.Count - 1, Int16)
                    node = root.ChildNodes(i)
                    Symbol = New CSymbol
                    Symbol.ImportXML(node.OuterXml)

                    ' Add takes the same lock again; SyncLock is re-entrant on one thread, so this
                    ' call does not block.
                    ISymbolCollection_Add(Symbol)
                Next
            End If
            End SyncLock
        End Sub

        Private ReadOnly Property ISymbolCollection_Item(ByVal Index As Object) As FxBPricesInterfaces.ISymbol Implements FxBPricesInterfaces.ISymbolCollection.Item
            Get
                SyncLock Me.lock
                    ' An unknown name gives Nothing, because a Hashtable returns Nothing for a
                    ' missing key.
                    ISymbolCollection_Item = DirectCast(Me.NameToSymbol(GetIdx(Index)), FxBPricesInterfaces.ISymbol)
                End SyncLock
            End Get
        End Property

        Private Function ISymbolCollection_Contains(ByVal Index As Object) As Boolean Implements FxBPricesInterfaces.ISymbolCollection.Contains
            SyncLock lock
                If Not DirectCast(Me.NameToSymbol(GetIdx(Index)), FxBPricesInterfaces.ISymbol) Is Nothing Then
                    ISymbolCollection_Contains = True
                Else
                    Return False
                End If
            End SyncLock
        End Function

        Private Property ISymbolCollection_XMLFormat() As FxBPricesInterfaces.FxBXMLFormat Implements FxBPricesInterfaces.ISymbolCollection.XMLFormat
            Get
                Return Me.FFxBXMLFormat
            End Get
            Set(ByVal Value As FxBPricesInterfaces.FxBXMLFormat)
                FFxBXMLFormat = Value
            End Set
        End Property

        ''' <summary>
        ''' Gives the caller, through the ByRef argument, a new document holding only an empty
        ''' collection root.
        ''' </summary>
        Private Sub getXmlDocument(ByRef Document As Xml.XmlDocument)
            Dim root As Xml.XmlNode

            Document = New Xml.XmlDocument
            root = modSharedFunctions.CreateElement(Document, modSharedFunctions.csSymbolCollection)

            Document.AppendChild(root)
        End Sub

        Private Function GetIdx(ByVal Index As Object) As String
            SyncLock Me.lock
                ' A string is tried as a long name first and otherwise used as a short name; any
                ' other value becomes a list position, so Item(1) returns the first listed symbol,
                ' and a position past the end makes the ArrayList throw.
                If VarType(Index) = VariantType.String Then
                    Dim name As String
                    name = CStr(Index)
                    If Me.LongNameToSymbol.ContainsKey(name) Then
                        GetIdx = CStr(Me.LongNameToSymbol(name))
                    Else
                        GetIdx = name
                    End If
                Else
                    GetIdx = CStr(Me.listSymbolTranslate(CInt(Index)))
                End If
            End SyncLock
        End Function
    End Class
End Namespace
