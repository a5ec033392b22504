' Shared helpers for reading typed values from XML and configuration documents, converting objects
' to and from XML or JSON text, and mapping between position types and order type plus
' time-in-force pairs, along with small dictionary, delegate and number utilities. The XML readers
' build on one another: typed getters call the text getters, which run an XPath query and fall
' back to a caller-supplied default. Serialization uses DataContract XML or Newtonsoft JSON. The
' JSON path relies on JsonSerializationBinder to write bare type names and to rename the type
' marker, and deserialization picks the format from the first non-blank character. The list of
' known order types is rebuilt by reflection on every request, and both root-named DataContract
' serialization and JSON type binding resolve against it.
Imports BridgeTraderInterfaces
Imports System.runtime.InteropServices
Imports FxBPrices
Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports System.Xml.Serialization
Imports System.Runtime.Serialization
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.ApplicationServices
Imports ElsymLogger
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Globalization
Imports Newtonsoft.Json
Imports FxBPricesInterfaces

Public Module modBridgeTraderHelper

    ''' <summary>
    ''' The ReadOnly fields below are set once, in declaration order, when the module is first used.
    ''' Each PrefixedTag field joins TagPrefix to its own suffix, so TagPrefix must stay declared
    ''' above every field that reads it. If it were moved below them, those initialisers would see
    ''' Nothing and the prefix would be dropped.
    ''' </summary>
    Friend ReadOnly Text01 As String = ""
    ''' <summary>
    ''' ErrSource is the source passed to every Err.Raise in
    ''' BridgeTraderPositionType_From_OrderType_TimeInForce; ErrInvalidOrderType and
    ''' ErrInvalidTimeInForce below are the descriptions it raises with.
    ''' </summary>
    Friend ReadOnly ErrSource As String = ""
    Friend ReadOnly Text02 As String = ""
    Friend ReadOnly Text03 As String = ""
    Friend ReadOnly Text04 As String = ""
    Friend ReadOnly Text05 As String = ""
    Friend ReadOnly Text06 As String = ""
    Friend ReadOnly Text07 As String = ""
    Friend ReadOnly Text08 As String = ""
    Friend ReadOnly Text09 As String = ""
    Friend ReadOnly Text10 As String = ""
    Friend ReadOnly ErrInvalidOrderType As String = ""
    Friend ReadOnly ErrInvalidTimeInForce As String = ""
    Friend ReadOnly Text11 As String = ""
    Friend ReadOnly TagPrefix As String = ""
    Friend ReadOnly PrefixedTag01 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag02 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag03 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag04 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag05 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag06 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag07 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag08 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag09 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag10 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag11 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag12 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag13 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag14 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag15 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag16 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag17 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag18 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag19 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag20 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag21 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag22 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag23 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag24 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag25 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag26 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag27 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag28 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag29 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag30 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag31 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag32 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag33 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag34 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag35 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag36 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag37 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag38 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag39 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag40 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag41 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag42 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag43 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag44 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag45 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag46 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag47 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag48 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag49 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag50 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag51 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag52 As String = TagPrefix & ""
    Friend ReadOnly PrefixedTag53 As String = TagPrefix & ""
    Friend ReadOnly Text12 As String = ""
    Friend ReadOnly Text13 As String = ""
    Friend ReadOnly Text14 As String = ""
    Friend ReadOnly Text15 As String = ""
    Friend ReadOnly Text16 As String = ""
    Friend ReadOnly Text17 As String = ""
    Friend ReadOnly Text18 As String = ""
    Friend ReadOnly Text19 As String = ""
    Friend ReadOnly Text20 As String = ""
    Friend ReadOnly Text21 As String = ""
    Friend ReadOnly Text22 As String = ""
    Friend ReadOnly Text23 As String = ""
    Friend ReadOnly Text24 As String = ""
    Friend ReadOnly PrefixedTag54 As String = TagPrefix & ""
    Friend ReadOnly Text25 As String = ""
    Friend ReadOnly Text26 As String = ""
    Friend ReadOnly Text27 As String = ""
    Friend ReadOnly Text28 As String = ""
    Friend ReadOnly Text29 As String = ""
    Friend ReadOnly Text30 As String = ""
    Friend ReadOnly Text31 As String = ""
    Friend ReadOnly Text32 As String = ""
    Friend ReadOnly Text33 As String = ""
    Friend ReadOnly Text34 As String = ""
    Friend ReadOnly Text35 As String = ""
    Friend ReadOnly Text36 As String = ""
    Friend ReadOnly Text37 As String = ""
    Friend ReadOnly Text38 As String = ""
    Friend ReadOnly Text39 As String = ""
    Friend ReadOnly Text40 As String = ""

    ''' <summary>
    ''' Each value has two names: btlUseGetMethod and btlUsePostMethod alias btlGET (0) and btlPOST
    ''' (1), so either spelling compares equal. A Select Case that lists both names of one value
    ''' only ever reaches the first arm.
    ''' </summary>
    Public Enum btlGetPost
        btlGET
        btlPOST
        btlUseGetMethod = btlGET
        btlUsePostMethod = btlPOST
    End Enum

#Region "Helpers"

    ''' <summary>
    ''' Runs cXPath against the whole document and returns the parent of the first selected node, in
    ''' document order, whose InnerText equals cValue exactly (case-sensitive, untrimmed); no match
    ''' gives Nothing. Select element nodes: an attribute node's ParentNode is Nothing, so an
    ''' attribute path returns Nothing even when the value is found. Example: path "//acct/num" with
    ''' value "42" returns the acct element that holds &lt;num&gt;42&lt;/num&gt;.
    ''' </summary>
    Friend Function FindParentNodeByValue(ByRef xNode As xml.XmlDocument, ByVal cXPath As String, ByVal cValue As String) As xml.XmlNode
        Dim l As xml.XmlNodeList
        Dim i As Integer, j As Integer
        Dim xNodeRes As xml.XmlNode = Nothing

        l = xNode.SelectNodes(cXPath)
        j = l.Count - 1
        For i = 0 To j
            If (l(i).InnerText = cValue) Then
                xNodeRes = l(i).ParentNode
                Exit For
            End If
        Next

        Return xNodeRes
    End Function

    ''' <summary>
    ''' Overwrites the text of the first node matching vPath under xNode. A Nothing node, or a path
    ''' that matches nothing, is a silent no-op, and no missing element is created. Setting
    ''' InnerText replaces all child nodes of the target with one text node, and vValue is converted
    ''' to String implicitly.
    ''' </summary>
    Friend Sub SetNodeText(ByRef xNode As xml.XmlNode, ByVal vPath As Object, ByVal vValue As Object)
        Dim xNodeTmp As xml.XmlNode

        If xNode Is Nothing Then Exit Sub

        xNodeTmp = xNode.SelectSingleNode(vPath)
        If Not (xNodeTmp Is Nothing) Then
            xNodeTmp.InnerText = vValue
        End If
    End Sub

    ''' <summary>
    ''' Reads a named attribute from an element and trims it. An absent attribute yields
    ''' vDefaultValue, but a present empty one yields "" rather than the default; an attribute
    ''' written as " 12 " comes back as "12". xNode's Attributes collection is read without a check,
    ''' so xNode must not be Nothing.
    ''' </summary>
    Friend Function GetAttributeValue(ByRef xNode As xml.XmlNode, ByVal vFieldname As String, Optional ByVal vDefaultValue As String = "") As String

        If (Not (xNode.Attributes(vFieldname) Is Nothing)) Then
            GetAttributeValue = xNode.Attributes(vFieldname).InnerText.Trim()
        Else
            GetAttributeValue = vDefaultValue
        End If
    End Function

    ''' <summary>
    ''' Evaluates vPath from the document's FirstChild. That is the root element only when nothing
    ''' (no XML declaration, comment or processing instruction) comes before it; otherwise relative
    ''' paths find nothing and the result is "". A document with no children leaves the return value
    ''' unassigned, so callers get Nothing rather than "". Any exception from the query becomes "".
    ''' </summary>
    Friend Function GetNodeText(ByRef xmlDoc As xml.XmlDocument, ByVal vPath As Object) As String
        Dim xmldocnode As xml.XmlNode

        Try
            If (Not (xmlDoc Is Nothing)) Then
                If xmlDoc.FirstChild IsNot Nothing Then
                    xmldocnode = xmlDoc.FirstChild
                    GetNodeText = GetNodeText(xmldocnode, vPath, "")
                End If
            Else
                GetNodeText = ""
            End If

        Catch
            GetNodeText = ""
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as the node overload of GetNodeText, but returns the matched node's InnerXml
    ''' (the markup of its children) instead of their text. For
    ''' &lt;a&gt;&lt;b&gt;1&lt;/b&gt;2&lt;/a&gt; selected at "a" this gives "&lt;b&gt;1&lt;/b&gt;2",
    ''' where GetNodeText gives "12". A Nothing node or no match gives vErrRetValue.
    ''' </summary>
    Friend Function GetNodeXml(ByRef xNode As xml.XmlNode, ByVal vPath As Object, Optional ByVal vErrRetValue As String = "") As String
        Dim xmlnode2 As xml.XmlNode
        Dim cRes As String

        cRes = vErrRetValue

        If Not (xNode Is Nothing) Then
            xmlnode2 = xNode.SelectSingleNode(vPath)
            If Not (xmlnode2 Is Nothing) Then cRes = xmlnode2.InnerXml
        End If

        GetNodeXml = cRes
    End Function

    ''' <summary>
    ''' Every typed reader in this region ends up here. The default is returned only for a Nothing
    ''' node or a path that selects nothing; an element that exists but is empty returns "", not
    ''' vErrRetValue.
    ''' </summary>
    Friend Function GetNodeText(ByRef xNode As xml.XmlNode, ByVal vPath As Object, Optional ByVal vErrRetValue As String = "") As String
        Dim xmlnode2 As xml.XmlNode
        Dim cRes As String

        cRes = vErrRetValue

        If Not (xNode Is Nothing) Then
            xmlnode2 = xNode.SelectSingleNode(vPath)
            If Not (xmlnode2 Is Nothing) Then cRes = xmlnode2.InnerText
        End If

        GetNodeText = cRes
    End Function

    ''' <summary>
    ''' Parses with the invariant culture and NumberStyles.Any, so "1,000" gives 1000 and "12.0"
    ''' gives 12 (zero fractional digits are accepted). "12.5", empty text or a missing node give
    ''' vErrRetValue. The text comes from the document overload of GetNodeText, so its FirstChild
    ''' rule applies.
    ''' </summary>
    Friend Function GetNodeInteger(ByRef xmlDoc As xml.XmlDocument, ByVal vPath As Object, Optional ByVal vErrRetValue As Integer = 0) As Integer
        Dim i As Integer

        Dim bb = Integer.TryParse(GetNodeText(xmlDoc, vPath), NumberStyles.Any, CultureInfo.InvariantCulture, i)

        If Not bb Then

            GetNodeInteger = vErrRetValue

            Exit Function
        End If

        GetNodeInteger = i
    End Function

    ''' <summary>
    ''' Starts from FirstChild like the document overload of GetNodeText. The Catch matters: the
    ''' node overload lets CBool throw on text such as "yes", and here that exception, or a Nothing
    ''' document, becomes vErrRetValue.
    ''' </summary>
    Friend Function GetNodeBoolean(ByRef xmlDoc As xml.XmlDocument, ByVal vPath As Object, Optional ByVal vErrRetValue As Boolean = False) As Boolean
        Try
            Dim xbase As xml.XmlNode = xmlDoc.FirstChild
            GetNodeBoolean = GetNodeBoolean(xbase, vPath, vErrRetValue)
        Catch ex As exception
            GetNodeBoolean = vErrRetValue
        End Try
    End Function

    ''' <summary>
    ''' Empty or missing text gives vErrRetValue. Otherwise CBool converts the text: "True" and
    ''' "False" in any case, and numeric text, where any nonzero value such as "2" is True. Text it
    ''' cannot convert throws InvalidCastException from this overload; only the document overload
    ''' catches it.
    ''' </summary>
    Friend Function GetNodeBoolean(ByRef x As xml.XmlNode, ByVal vPath As Object, Optional ByVal vErrRetValue As Boolean = False) As Boolean
        Dim cTmp As String

        GetNodeBoolean = vErrRetValue

        cTmp = GetNodeText(x, vPath)
        If Len(cTmp) > 0 Then
            GetNodeBoolean = CBool(cTmp)
        End If
    End Function

    ''' <summary>
    ''' Document entry point: starts from FirstChild and turns any exception, including one from a
    ''' Nothing document, into vErrRetValue.
    ''' </summary>
    Friend Function GetNodeDouble(ByRef xmlDoc As xml.XmlDocument, ByVal vPath As Object, Optional ByVal vErrRetValue As Double = 0.0) As Double
        Try
            Dim xbase As xml.XmlNode = xmlDoc.FirstChild
            GetNodeDouble = GetNodeDouble(xbase, vPath, vErrRetValue)
        Catch ex As exception
            GetNodeDouble = vErrRetValue
        End Try
    End Function

    ''' <summary>
    ''' Parsed with the invariant culture and NumberStyles.Any, so "1.5" gives 1.5, while a comma
    ''' counts as a thousands separator and "1,5" gives 15. Unparsable or missing text returns
    ''' vErrRetValue and nothing is thrown.
    ''' </summary>
    Friend Function GetNodeDouble(ByRef xmlDoc As xml.XmlNode, ByVal vPath As Object, Optional ByVal vErrRetValue As Double = 0.0) As Double
        Dim d As Double

        Dim bb = double.TryParse(GetNodeText(xmlDoc, vPath), NumberStyles.Any, CultureInfo.InvariantCulture, d)

        If Not bb Then

            GetNodeDouble = vErrRetValue

            Exit Function
        End If

        GetNodeDouble = d
    End Function

    ''' <summary>
    ''' Builds a serializer for type, writes value into an in-memory stream through
    ''' SerializeToStream, then decodes it with UTF8ByteArrayToString. That call keeps only the text
    ''' from the first '&lt;' to the last '&gt;', dropping the unused tail of GetBuffer and any
    ''' leading encoding preamble. When bm is given, it is marked in the order XmlSerializerNew,
    ''' XmlSerializerDone, XmlSerializerRead, XmlSerializerReadFromStream; the last mark sits in
    ''' Finally, so it runs after the string is built.
    ''' </summary>
    Public Function SerializeXmlSerializer(ByVal value As Object, ByVal type As Type, Optional ByRef bm As Benchmarker = Nothing) As String
        Dim xmlserialize As XmlSerializer = New XmlSerializer(type)
        Using mem = New MemoryStream
            SerializeToStream(xmlserialize, value, mem, bm)
            If bm IsNot Nothing Then bm.Mark("XmlSerializerRead")
            Try
                Return UTF8ByteArrayToString(mem.GetBuffer())
            Finally
                If bm IsNot Nothing Then bm.Mark("XmlSerializerReadFromStream")
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Writes the whole document without an XML declaration. Flush must come before GetBuffer, or
    ''' output still buffered in the writer would be missing. The trim in UTF8ByteArrayToString then
    ''' removes the buffer's unused tail. Output with no '&lt;', as from an empty document, makes
    ''' that trim throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Function XmlDocToString(ByRef xmldoc As Xml.XmlDocument) As String
        Dim settings As XmlWriterSettings = New XmlWriterSettings()
        settings.OmitXmlDeclaration = True
        settings.Encoding = System.Text.Encoding.UTF8

        Using memStream As New MemoryStream()
            Using writer As XmlWriter = Xml.XmlWriter.Create(memStream, settings)
                xmldoc.WriteTo(writer)
                writer.Flush()
                Return UTF8ByteArrayToString(memStream.GetBuffer)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Writes value to s as UTF-8 with no XML declaration. Adding the empty prefix and namespace
    ''' pair stops XmlSerializer from putting its default xsi and xsd namespace declarations on the
    ''' root. Disposing the writer flushes it; CloseOutput keeps its default, so s stays open for
    ''' the caller to read.
    ''' </summary>
    Public Sub SerializeToStream(ByVal xs As XmlSerializer, ByVal value As Object, ByRef s As System.IO.Stream, Optional ByRef bm As Benchmarker = Nothing)
        Dim settings As XmlWriterSettings = New XmlWriterSettings()
        Dim ns As New System.Xml.Serialization.XmlSerializerNamespaces
        If bm IsNot Nothing Then bm.Mark("XmlSerializerNew")
        ns.Add("", "")
        settings.OmitXmlDeclaration = True
        settings.Encoding = System.Text.Encoding.UTF8
        Try
            Using writer As XmlWriter = xml.XmlWriter.Create(s, settings)
                xs.Serialize(writer, value, ns)
            End Using
        Finally
            If bm IsNot Nothing Then bm.Mark("XmlSerializerDone")
        End Try
    End Sub

#End Region


#Region "Serialization"

    ''' <summary>
    ''' Inverse of SerializeXmlSerializer: the string is encoded back to UTF-8 bytes and read by a
    ''' serializer built for objType. If the root element does not match what objType expects,
    ''' Deserialize throws InvalidOperationException.
    ''' </summary>
    Friend Function DeserializeXmlSerializer(ByVal s As String, ByVal objType As Type) As Object
        'XML Serialization
        Dim ser As XmlSerializer = New XmlSerializer(objType)
        Using memStream = New MemoryStream(StringToUTF8ByteArray(s))
            Return (ser.Deserialize(memStream))
        End Using
    End Function

    ''' <summary>
    ''' Overload with no extra known types; useXML chooses DataContract XML, otherwise JSON.
    ''' </summary>
    Public Function SerializeDataContract(ByVal value As Object, ByVal type As Type, ByVal useXML As Boolean) As String
        Return SerializeDataContract(value, type, New Type() {}, useXML)
    End Function

    ''' <summary>
    ''' The XML path uses DataContractSerializer through an XmlTextWriter and then cuts the buffer
    ''' from the first '&lt;' to the last '&gt;'. The JSON path uses Newtonsoft with
    ''' TypeNameHandling.Auto, which writes a type marker only where the runtime type differs from
    ''' the declared one. JsonSerializationBinder supplies the bare class name, and AdjustTypeNames
    ''' renames the marker. Example: a COrderResult held in a property declared as Object comes out
    ''' as {"__type":"COrderResult",...}. knownTypes is used only by the XML path.
    ''' </summary>
    Friend Function SerializeDataContract(ByVal s As Object, ByVal objType As Type, ByVal knownTypes() As Type, ByVal useXML As Boolean) As String
        If useXML Then
            'DataContract XML
            Dim ser = New DataContractSerializer(objType, knownTypes)
            Using mem = New MemoryStream()
                Using writer As XmlWriter = New XmlTextWriter(mem, System.Text.Encoding.UTF8)
                    ser.WriteObject(writer, s)
                End Using
                SerializeDataContract = (UTF8ByteArrayToString(mem.GetBuffer))
            End Using
        Else
            'Json
            Dim jsonSerSet As JsonSerializerSettings = New JsonSerializerSettings
            jsonSerSet.TypeNameHandling = Newtonsoft.Json.TypeNameHandling.Auto
            jsonSerSet.SerializationBinder = New JsonSerializationBinder
            SerializeDataContract = JsonSerializationBinder.AdjustTypeNames(JsonConvert.SerializeObject(s, objType, jsonSerSet), True)
        End If
    End Function

    ''' <summary>
    ''' Overload with no extra known types, which matter only for XML input.
    ''' </summary>
    Friend Function DeserializeDataContract(ByVal s As String, ByVal objType As Type) As Object
        Dim knownTypes() As Type = New Type() {}
        Return DeserializeDataContract(s, objType, knownTypes)
    End Function

    ''' <summary>
    ''' Picks the format from the first non-blank character: '&lt;' reads DataContract XML and '{'
    ''' reads JSON. Nothing, "" and anything else, including a JSON array starting with '[', return
    ''' Nothing without error. On the JSON path, the wire marker "__type" is first turned back into
    ''' "$type". ReadAhead lets that marker appear anywhere in an object, not only as its first
    ''' property, and the binder then resolves the bare name.
    ''' </summary>
    Friend Function DeserializeDataContract(ByVal s As String, ByVal objType As Type, ByVal knownTypes() As Type) As Object
        Dim res As Object = Nothing
        Dim jsonSerSet As JsonSerializerSettings
        If String.IsNullOrEmpty(s) = False Then
            If s.TrimStart().StartsWith("<") Then
                'DataContract XML
                Dim ser As DataContractSerializer = New DataContractSerializer(objType, knownTypes)
                Using memStream = New MemoryStream(StringToUTF8ByteArray(s))
                    res = (ser.ReadObject(memStream))
                End Using
            ElseIf s.TrimStart().StartsWith("{") Then
                'Json
                jsonSerSet = New JsonSerializerSettings
                jsonSerSet.TypeNameHandling = Newtonsoft.Json.TypeNameHandling.Auto
                jsonSerSet.SerializationBinder = New JsonSerializationBinder
                jsonSerSet.MetadataPropertyHandling = Newtonsoft.Json.MetadataPropertyHandling.ReadAhead
                s = JsonSerializationBinder.AdjustTypeNames(s, False)
                res = (JsonConvert.DeserializeObject(s, objType, jsonSerSet))
            Else
                'Empty
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Scans every type in the executing assembly and keeps COrder, COrders and every type
    ''' assignable to either, plus exactly COrderContingent, COrderOptionLeg and COrderResult, then
    ''' appends CLPHedgeQuote from FxBPrices. The list is rebuilt by reflection on every call. The
    ''' root-named DataContract methods and JsonSerializationBinder.BindToType both resolve against
    ''' it, so a new order class is found there only if it passes one of these tests.
    ''' </summary>
    Friend Function GetOrderKnownTypes() As Type()

        Dim k As ArrayList = New ArrayList()
        Dim i As Integer
        Dim curType As Type
        Dim types() As System.Type = System.Reflection.Assembly.GetExecutingAssembly.GetTypes()

        i = 0
        Do While i < types.Length
            curType = types(i)
            If GetType(COrder).IsAssignableFrom(curType) Or GetType(COrders).IsAssignableFrom(curType) Or curType Is GetType(COrderContingent) Or curType Is GetType(COrderOptionLeg) Or curType Is GetType(COrderResult) Then
                k.Add(curType)
            End If
            i = i + 1
        Loop
        k.Add(GetType(FxBPrices.CLPHedgeQuote))

        Return (k.ToArray(GetType(Type)))
    End Function

    Friend Function OrderSerializationName() As String
        Return "order"
    End Function

    ''' <summary>DataContract XML of one object under the given root element name, indented when pretty.</summary>
    Friend Function SerializeObject(ByVal value As Object, ByVal type As Type, ByVal rootName As String, ByVal pretty As Boolean) As String
        ' The serializer gets the caller's root name, an empty namespace and the order known
        ' types, so DeserializeObject must be given the same rootName to read the text back.
        ' Output goes to a StringBuilder, so no byte trimming is involved.
        Dim ser As New DataContractSerializer(type, rootName, "", GetOrderKnownTypes())
        Dim sb As New StringBuilder
        Using w As XmlWriter = XmlWriter.Create(sb, New XmlWriterSettings With {.Indent = pretty, .OmitXmlDeclaration = True})
            ser.WriteObject(w, value)
        End Using
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Counterpart of SerializeObject: the root element must be named rootName in the empty
    ''' namespace, or ReadObject throws SerializationException, and any nested types must be among
    ''' GetOrderKnownTypes.
    ''' </summary>
    Friend Function DeserializeObject(ByVal s As String, ByVal type As Type, ByVal rootName As String) As Object
        Using r As XmlReader = XmlReader.Create(New StringReader(s))
            Return New DataContractSerializer(type, rootName, "", GetOrderKnownTypes()).ReadObject(r)
        End Using
    End Function

    ''' <summary>
    ''' Same reflection scan as GetOrderKnownTypes, keeping CFXBStat, CFXBStats and every type
    ''' assignable to either; no type from outside the executing assembly is added.
    ''' </summary>
    Friend Function GetStatKnownTypes() As Type()

        Dim k As New ArrayList
        Dim i As Integer
        Dim curType As Type
        Dim types() As System.Type = System.Reflection.Assembly.GetExecutingAssembly.GetTypes()

        i = 0
        Do While i < types.Length
            curType = types(i)
            If GetType(CFXBStat).IsAssignableFrom(curType) Or GetType(CFXBStats).IsAssignableFrom(curType) Then
                k.Add(curType)
            End If
            i = i + 1
        Loop

        Return k.ToArray(GetType(Type))
    End Function

    ''' <summary>
    ''' A plain UTF8Encoding's GetBytes never emits a byte-order mark, so the bytes start directly
    ''' with the text.
    ''' </summary>
    Private Function StringToUTF8ByteArray(ByVal s As String) As Byte()
        Dim u As UTF8Encoding = New UTF8Encoding()
        Return u.GetBytes(s)
    End Function

    ''' <summary>
    ''' Decodes only the bytes from the first '&lt;' through the last '&gt;'. This strips the
    ''' zero-filled tail of a MemoryStream's GetBuffer and any bytes before the root, such as an
    ''' encoding preamble. Example: a 256-byte buffer with 3 preamble bytes followed by 40 bytes of
    ''' XML gives start 3 and last 42, so 40 bytes are decoded. Input with no '&lt;' gives start -1,
    ''' and GetString throws ArgumentOutOfRangeException, so this suits XML text only.
    ''' </summary>
    Private Function UTF8ByteArrayToString(ByVal s As Byte()) As String
        Dim u As UTF8Encoding = New UTF8Encoding()
        Dim start = Array.IndexOf(Of Byte)(s, Convert.ToByte("<"c))
        Dim last = Array.LastIndexOf(Of Byte)(s, Convert.ToByte(">"c))
        Return u.GetString(s, start, last - start + 1)
    End Function

#End Region

#Region "Data type"

    ''' <summary>
    ''' Passes NoCurrentDateDefault and the date literal to TryParseDateEnglish. Whether parsing
    ''' succeeded is not checked here; r is returned as that call leaves it.
    ''' </summary>
    Friend Function ParseDate(ByVal s As String) As DateTime
        Dim r As DateTime

        TryParseDateEnglish(s, DateTimeStyles.NoCurrentDateDefault, r, #1/1/1900#)

        Return r
    End Function

    ''' <summary>
    ''' Day/month/year with 24-hour time and tenths of a second, so 350 ms shows as ".3". No culture
    ''' is passed, so the "/" and ":" in the pattern become the current culture's date and time
    ''' separators. If formatting throws, the Catch returns "".
    ''' </summary>
    Friend Function FormatDate(ByVal d As DateTime) As String
        Try
            Return d.ToString("dd/MM/yyyy HH:mm:ss.f")
        Catch ex As exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Parses as a Double (invariant culture, NumberStyles.Any) and converts with Convert.ToInt64,
    ''' which rounds to the nearest integer and sends halves to even. So "2.5" gives 2, "3.5" gives
    ''' 4, "1,234.7" gives 1235, and unparsable text gives 0. A value outside the Long range makes
    ''' Convert.ToInt64 throw OverflowException.
    ''' </summary>
    Friend Function ParseLong(ByVal s As String) As Long
        Dim t As Double

        Dim bb = Double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, t)

        If Not bb Then t = 0.0

        Return Convert.ToInt64(t)
    End Function

    ''' <summary>
    ''' Invariant culture with NumberStyles.Any: "1.5" gives 1.5, a comma counts as a thousands
    ''' separator so "1,5" gives 15, and parentheses mean negative, so "(3)" gives -3. Nothing, ""
    ''' or unparsable text returns defaultValue.
    ''' </summary>
    Friend Function ParseDouble(ByVal s As String, Optional defaultValue As Double = 0) As Double
        Dim t As Double

        Dim bb = Double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, t)

        If Not bb Then t = defaultValue

        Return t
    End Function

    ''' <summary>
    ''' Same rules as ParseDouble, but for Integer: "1,000" gives 1000 and "7.0" gives 7. "7.5" or a
    ''' value beyond the Integer range returns defaultValue instead of rounding or throwing.
    ''' </summary>
    Friend Function ParseInteger(ByVal s As String, Optional defaultValue As Integer = 0) As Integer
        Dim t As Integer

        Dim bb = Integer.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, t)

        If Not bb Then t = defaultValue

        Return t
    End Function

    ''' <summary>
    ''' Formats a whole number with no group separators in the invariant culture; Nothing formats
    ''' defaultValue. Example: 1234.7 gives "1235". The fraction is lost, so ParseDouble cannot
    ''' restore the original value; ToStringValue keeps it.
    ''' </summary>
    Friend Function FormatNullableDouble(ByVal s As Nullable(Of Double), Optional defaultValue As Double = 0) As String
        Return s.GetValueOrDefault(defaultValue).ToString("0", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The text ParseDouble reads back: the value with all its digits ("R"), so 1.06474 gives
    ''' "1.06474". Nothing formats defaultValue instead.
    ''' </summary>
    Friend Function ToStringValue(ByVal s As Nullable(Of Double), Optional defaultValue As Double = 0) As String
        Return s.GetValueOrDefault(defaultValue).ToString("R", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Native call returning the Windows millisecond tick count since system start. It is read as a
    ''' signed Integer, so the value goes negative after about 24.8 days of uptime and wraps around
    ''' later.
    ''' </summary>
    Friend Declare Function timeGetTime Lib "winmm.dll" () As Integer

    ''' <summary>
    ''' Rounds half away from zero, unlike Math.Round's default of half to even: 2.5 gives 3 and
    ''' -2.5 gives -3, where the default gives 2 and -2. A digits value outside 0 to 15 throws
    ''' before any rounding. Double.Equals, unlike =, treats NaN as equal to NaN, so NaN and
    ''' negative infinity return 0, while positive infinity goes through to Math.Round and comes
    ''' back unchanged.
    ''' </summary>
    Public Function Round(value As Double, Optional digits As Integer = 0) As Double
        If (digits < 0) Or (digits > 15) Then
            Throw New ArgumentOutOfRangeException("digits", "Rounding digits must be between 0 and 15, inclusive.")
        End If
        If value.Equals(Double.NaN) Or value.Equals(Double.NegativeInfinity) Then
            Return 0.0
        End If
        Return Math.Round(value, digits, MidpointRounding.AwayFromZero)

    End Function

#End Region

#Region "Enums"

    ''' <summary>
    ''' Maps each listed position type to its order type; any other value gives Unknown. Together
    ''' with BridgeTraderTimeInForce_From_PositionType it inverts
    ''' BridgeTraderPositionType_From_OrderType_TimeInForce: for each of the eleven listed types,
    ''' the order type and time in force produced map back to the same position type. A change to
    ''' one of the three tables must be mirrored in the other two.
    ''' </summary>
    Friend Function BridgeTraderOrderType_From_PositionType(ByVal positionType As BridgeTraderInterfaces.BridgeTraderPositionType) As BridgeTraderInterfaces.BridgeTraderOrderType
        Select Case positionType
            Case BridgeTraderInterfaces.BridgeTraderPositionType.CLPHedgeBuy
                BridgeTraderOrderType_From_PositionType = BridgeTraderOrderType.Market
            Case BridgeTraderInterfaces.BridgeTraderPositionType.CFXStraightBuy
                BridgeTraderOrderType_From_PositionType = BridgeTraderOrderType.Limit
            Case BridgeTraderInterfaces.BridgeTraderPositionType.CFXStraightSell
                BridgeTraderOrderType_From_PositionType = BridgeTraderOrderType.Limit
            Case BridgeTraderInterfaces.BridgeTraderPositionType.CFXSwapBuy
                BridgeTraderOrderType_From_PositionType = BridgeTraderOrderType.MarketDuty
            Case BridgeTraderInterfaces.BridgeTraderPositionType.CFXSwapSell
                BridgeTraderOrderType_From_PositionType = BridgeTraderOrderType.MarketDuty
            Case BridgeTraderInterfaces.BridgeTraderPositionType.FXCStraightSell
                BridgeTraderOrderType_From_PositionType = BridgeTraderOrderType.Limit
            Case BridgeTraderInterfaces.BridgeTraderPositionType.FXCSwapBuy
                BridgeTraderOrderType_From_PositionType = BridgeTraderOrderType.MarketDuty
            Case BridgeTraderInterfaces.BridgeTraderPositionType.FXCSell
                BridgeTraderOrderType_From_PositionType = BridgeTraderOrderType.LimitId
            Case BridgeTraderInterfaces.BridgeTraderPositionType.FXCBuy
                BridgeTraderOrderType_From_PositionType = BridgeTraderOrderType.LimitId
            Case BridgeTraderInterfaces.BridgeTraderPositionType.FXCDMABuy
                BridgeTraderOrderType_From_PositionType = BridgeTraderOrderType.LimitId
            Case BridgeTraderInterfaces.BridgeTraderPositionType.FXCDMASell
                BridgeTraderOrderType_From_PositionType = BridgeTraderOrderType.LimitId
            Case Else
                BridgeTraderOrderType_From_PositionType = BridgeTraderInterfaces.BridgeTraderOrderType.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Time-in-force half of the same table; unlisted position types give Unknown. Example:
    ''' CFXSwapSell gives ImmediateOrCancel here and MarketDuty from the order-type mapping, and
    ''' MarketDuty with ImmediateOrCancel maps back to CFXSwapSell.
    ''' </summary>
    Friend Function BridgeTraderTimeInForce_From_PositionType(ByVal positionType As BridgeTraderInterfaces.BridgeTraderPositionType) As BridgeTraderInterfaces.BridgeTraderTimeInForce
        Select Case positionType
            Case BridgeTraderInterfaces.BridgeTraderPositionType.CLPHedgeBuy
                BridgeTraderTimeInForce_From_PositionType = BridgeTraderTimeInForce.Day
            Case BridgeTraderInterfaces.BridgeTraderPositionType.CFXStraightBuy
                BridgeTraderTimeInForce_From_PositionType = BridgeTraderTimeInForce.Good
            Case BridgeTraderInterfaces.BridgeTraderPositionType.CFXStraightSell
                BridgeTraderTimeInForce_From_PositionType = BridgeTraderTimeInForce.ImmediateOrCancel
            Case BridgeTraderInterfaces.BridgeTraderPositionType.CFXSwapBuy
                BridgeTraderTimeInForce_From_PositionType = BridgeTraderTimeInForce.Good
            Case BridgeTraderInterfaces.BridgeTraderPositionType.CFXSwapSell
                BridgeTraderTimeInForce_From_PositionType = BridgeTraderTimeInForce.ImmediateOrCancel
            Case BridgeTraderInterfaces.BridgeTraderPositionType.FXCStraightSell
                BridgeTraderTimeInForce_From_PositionType = BridgeTraderTimeInForce.FillOrKill
            Case BridgeTraderInterfaces.BridgeTraderPositionType.FXCSwapBuy
                BridgeTraderTimeInForce_From_PositionType = BridgeTraderTimeInForce.FillOrKill
            Case BridgeTraderInterfaces.BridgeTraderPositionType.FXCSell
                BridgeTraderTimeInForce_From_PositionType = BridgeTraderTimeInForce.Good
            Case BridgeTraderInterfaces.BridgeTraderPositionType.FXCBuy
                BridgeTraderTimeInForce_From_PositionType = BridgeTraderTimeInForce.Day
            Case BridgeTraderInterfaces.BridgeTraderPositionType.FXCDMABuy
                BridgeTraderTimeInForce_From_PositionType = BridgeTraderTimeInForce.ImmediateOrCancel
            Case BridgeTraderInterfaces.BridgeTraderPositionType.FXCDMASell
                BridgeTraderTimeInForce_From_PositionType = BridgeTraderTimeInForce.FillOrKill
            Case Else
                BridgeTraderTimeInForce_From_PositionType = BridgeTraderInterfaces.BridgeTraderTimeInForce.Unknown
        End Select
    End Function

    ''' <summary>
    ''' The text is upper-cased and mapped to a position type, then the enum overload supplies the
    ''' time in force. Text that matches no case, including "FXCBUY", which has no case of its own,
    ''' keeps the FXCBuy starting value and gives Day. Example: "rsw" becomes CFXSwapSell and gives
    ''' ImmediateOrCancel. A Nothing string throws at ToUpper.
    ''' </summary>
    Friend Function BridgeTraderTimeInForce_From_PositionType(ByVal s As String) As BridgeTraderInterfaces.BridgeTraderTimeInForce
        Dim c As String
        Dim ipt As BridgeTraderPositionType = BridgeTraderPositionType.FXCBuy
        c = s.ToUpper
        Select Case c
            Case "CLPHEDGEBUY"
                ipt = BridgeTraderPositionType.CLPHedgeBuy
            Case "CFXSTRAIGHTBUY"
                ipt = BridgeTraderPositionType.CFXStraightBuy
            Case "RST"
                ipt = BridgeTraderPositionType.CFXStraightSell
            Case "CFXSWAPBUY"
                ipt = BridgeTraderPositionType.CFXSwapBuy
            Case "RSW"
                ipt = BridgeTraderPositionType.CFXSwapSell
            Case "COV"
                ipt = BridgeTraderPositionType.FXCStraightSell
            Case "ADX_LEX"
                ipt = BridgeTraderPositionType.FXCSwapBuy
            Case "FXCSELL"
                ipt = BridgeTraderPositionType.FXCSell
            Case "FXCDMABUY"
                ipt = BridgeTraderPositionType.FXCDMABuy
            Case "FXCDMASELL"
                ipt = BridgeTraderPositionType.FXCDMASell
        End Select

        BridgeTraderTimeInForce_From_PositionType = BridgeTraderTimeInForce_From_PositionType(ipt)
    End Function

    ''' <summary>
    ''' Public entry to the position-type mapping below; it raises the same errors.
    ''' </summary>
    Public Function gpt(ByVal orderType As BridgeTraderInterfaces.BridgeTraderOrderType, ByVal timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce) As BridgeTraderInterfaces.BridgeTraderPositionType
        Return BridgeTraderPositionType_From_OrderType_TimeInForce(orderType, timeInForce)
    End Function

    ''' <summary>
    ''' Two-level lookup: the order type picks a branch, and the time in force picks the position
    ''' type within it. Pairs without a position type are raised, not returned. An unlisted time in
    ''' force raises vbObjectError + 10009 with ErrInvalidTimeInForce; an unlisted order type,
    ''' including Unknown, raises vbObjectError + 10010 with ErrInvalidOrderType; both use
    ''' ErrSource. Example: Limit with Day has no arm and raises 10009, even though Day is accepted
    ''' for Market and LimitId.
    ''' </summary>
    Friend Function BridgeTraderPositionType_From_OrderType_TimeInForce(ByVal orderType As BridgeTraderInterfaces.BridgeTraderOrderType, ByVal timeInForce As BridgeTraderInterfaces.BridgeTraderTimeInForce) As BridgeTraderInterfaces.BridgeTraderPositionType

        Select Case orderType
            Case BridgeTraderInterfaces.BridgeTraderOrderType.Market
                Select Case timeInForce
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.Day
                        BridgeTraderPositionType_From_OrderType_TimeInForce = BridgeTraderPositionType.CLPHedgeBuy
                    Case Else
                        Err.Raise(vbObjectError + 10009, ErrSource, ErrInvalidTimeInForce, Nothing, Nothing)
                End Select
            Case BridgeTraderInterfaces.BridgeTraderOrderType.Limit
                Select Case timeInForce
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.Good
                        BridgeTraderPositionType_From_OrderType_TimeInForce = BridgeTraderPositionType.CFXStraightBuy
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.ImmediateOrCancel
                        BridgeTraderPositionType_From_OrderType_TimeInForce = BridgeTraderPositionType.CFXStraightSell
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.FillOrKill
                        BridgeTraderPositionType_From_OrderType_TimeInForce = BridgeTraderPositionType.FXCStraightSell
                    Case Else
                        Err.Raise(vbObjectError + 10009, ErrSource, ErrInvalidTimeInForce, Nothing, Nothing)
                End Select
            Case BridgeTraderInterfaces.BridgeTraderOrderType.MarketDuty
                Select Case timeInForce
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.Good
                        BridgeTraderPositionType_From_OrderType_TimeInForce = BridgeTraderPositionType.CFXSwapBuy
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.ImmediateOrCancel
                        BridgeTraderPositionType_From_OrderType_TimeInForce = BridgeTraderPositionType.CFXSwapSell
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.FillOrKill
                        BridgeTraderPositionType_From_OrderType_TimeInForce = BridgeTraderPositionType.FXCSwapBuy
                    Case Else
                        Err.Raise(vbObjectError + 10009, ErrSource, ErrInvalidTimeInForce, Nothing, Nothing)
                End Select
            Case BridgeTraderInterfaces.BridgeTraderOrderType.LimitId
                Select Case timeInForce
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.Day
                        BridgeTraderPositionType_From_OrderType_TimeInForce = BridgeTraderPositionType.FXCBuy
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.Good
                        BridgeTraderPositionType_From_OrderType_TimeInForce = BridgeTraderPositionType.FXCSell
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.ImmediateOrCancel
                        BridgeTraderPositionType_From_OrderType_TimeInForce = BridgeTraderPositionType.FXCDMABuy
                    Case BridgeTraderInterfaces.BridgeTraderTimeInForce.FillOrKill
                        BridgeTraderPositionType_From_OrderType_TimeInForce = BridgeTraderPositionType.FXCDMASell
                    Case Else
                        Err.Raise(vbObjectError + 10009, ErrSource, ErrInvalidTimeInForce, Nothing, Nothing)
                End Select
            Case Else
                Err.Raise(vbObjectError + 10010, ErrSource, ErrInvalidOrderType, Nothing, Nothing)
        End Select
    End Function

    ''' <summary>
    ''' One-letter codes for the four coverage values that have one; None and any unlisted value
    ''' give "". These cases are separate from the daily, monthly, yearly and current values that
    ''' GetReportCoverageAttribute handles.
    ''' </summary>
    Friend Function ReportCoverages_To_String(ByVal reportCoverages As BridgeTraderInterfaces.BridgeTraderReportCoverages) As String
        Select Case reportCoverages
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.None
                ReportCoverages_To_String = ""
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.Immediate
                ReportCoverages_To_String = "I"
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.Stopped
                ReportCoverages_To_String = "S"
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.Managed
                ReportCoverages_To_String = "M"
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.Completed
                ReportCoverages_To_String = "C"
            Case Else
                ReportCoverages_To_String = ""
        End Select
    End Function

    ''' <summary>
    ''' CType from String uses Visual Basic conversion: numeric text is parsed and then rounded to
    ''' an Integer, so "7" gives 7 and "2.5" gives 2 (half to even). Text that fails to convert, or
    ''' that overflows, gives 0 instead of throwing.
    ''' </summary>
    Friend Function ToIntegerOrZero(ByVal s As String) As Integer
        Try
            ToIntegerOrZero = CType(s, Integer)
        Catch ex As Exception
            ToIntegerOrZero = 0
        End Try
    End Function

#End Region


#Region "Generics"

    ''' <summary>
    ''' Looks key up in the Hashtable and casts the stored Object to T. A missing key and a
    ''' conversion that throws both yield defaultValue. The exception is swallowed, so a setting of
    ''' the wrong type looks the same as an absent one.
    ''' </summary>
    Public Function getValue(Of T)(ByVal key As String, ByVal defaultValue As T, _
                                    ByRef settings As System.Collections.Hashtable) As T
        Dim r As T = defaultValue
        If settings.ContainsKey(key) Then
            Try
                r = CType(settings.Item(key), T)
            Catch ex As Exception

            End Try

        End If
        Return r
    End Function

    ''' <summary>
    ''' Calls each target of a multicast delegate one at a time through ProcessDelegate_Single, so
    ''' each subscriber can be moved to its own thread. A Nothing delegate does nothing. An
    ''' exception from one subscriber ends the loop, and the later subscribers are not called.
    ''' </summary>
    Public Sub ProcessDelegate(ByVal del As [Delegate], ByVal ParamArray args() As Object)
        Dim iel As [Delegate]()
        Dim i As Integer
        Dim el As [Delegate]

        If del IsNot Nothing Then
            iel = del.GetInvocationList
            i = 0
            Do While i < iel.Length
                el = iel(i)
                ProcessDelegate_Single(el, args)
                i = i + 1
            Loop
        End If
    End Sub

    ''' <summary>
    ''' If the target object implements ISynchronizeInvoke (a Windows Forms control, for example)
    ''' and reports InvokeRequired, the call is marshalled with Invoke, which blocks until the
    ''' owning thread has run it. Otherwise it runs on the calling thread. DynamicInvoke wraps
    ''' exceptions from the target in TargetInvocationException. A Shared method has a Nothing
    ''' Target, so it always takes the direct path.
    ''' </summary>
    Friend Sub ProcessDelegate_Single(ByVal del As [Delegate], ByVal ParamArray args() As Object)
        Dim isi As System.ComponentModel.ISynchronizeInvoke

        'execute local invocation directly
        If TypeOf del.Target Is ISynchronizeInvoke Then
            isi = CType(del.Target, ISynchronizeInvoke)
            If isi.InvokeRequired Then
                isi.Invoke(del, args)
            Else
                del.DynamicInvoke(args)
            End If
        Else
            del.DynamicInvoke(args)
        End If
    End Sub

    ''' <summary>
    ''' Nothing, "" and text made only of whitespace characters return True; the loop returns False
    ''' at the first non-whitespace character.
    ''' </summary>
    Public Function IsNullOrWhiteSpace(ByVal value As String) As Boolean
        If value IsNot Nothing Then
            For Each c In value
                If Char.IsWhiteSpace(c) = False Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function

#Region "Dictionary"

    ''' <summary>
    ''' Removes one count for key. A missing key is left alone, and a count that reaches zero
    ''' removes the key, so together with Increment the dictionary holds only keys with a positive
    ''' count. Example: {a:2} becomes {a:1}, and the next call removes a. A count already at zero or
    ''' below, set by other code, is simply lowered further.
    ''' </summary>
    Public Sub Decrement(Of T)(dict As Dictionary(Of T, Integer), key As T)

        If dict Is Nothing Then Throw New ArgumentNullException(NameOf(dict))

        Dim count As Integer
        If dict.TryGetValue(key, count) Then
            If count = 1 Then
                dict.Remove(key)
            Else
                dict.Item(key) = count - 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds one count for key: a missing key starts at 1, and an existing one goes up by one.
    ''' </summary>
    Public Sub Increment(Of T)(dict As Dictionary(Of T, Integer), key As T)

        If dict Is Nothing Then Throw New ArgumentNullException(NameOf(dict))

        Dim count As Integer
        If dict.TryGetValue(key, count) Then
            dict.Item(key) = count + 1
        Else
            dict.Item(key) = 1

        End If

    End Sub

    ''' <summary>
    ''' Copies the pairs into a new Dictionary with the default key comparer, so a source built with
    ''' a case-insensitive comparer becomes case-sensitive. The copy is shallow, so reference values
    ''' are shared. A sequence with a repeated key throws ArgumentException.
    ''' </summary>
    Public Function Clone(Of T, V)(ByVal dict As IEnumerable(Of KeyValuePair(Of T, V))) As Dictionary(Of T, V)

        If dict Is Nothing Then Throw New ArgumentNullException(NameOf(dict))
        Return dict.ToDictionary(Function(k) k.Key, Function(kv) kv.Value)

    End Function

#End Region

#Region "IBridgeTrader extensions"

    ''' <summary>
    ''' Groups positions by AccountNumber. dict resolves to the List overload of AddToCollection, so
    ''' each account's list is created on first use and keeps duplicates in the order they were
    ''' added.
    ''' </summary>
    Public Sub AddByAccount(ByVal dict As IDictionary(Of String, List(Of IBTPosition)), pos As IBTPosition)
        modBridgeTraderHelper.AddToCollection(dict, pos.AccountNumber, pos)
    End Sub

#End Region

#Region "General extensions"

    ''' <summary>
    ''' The key's HashSet is created and stored on first use, and a value already in it is ignored.
    ''' A Nothing key makes a Dictionary throw.
    ''' </summary>
    Public Sub AddToCollection(Of K, V)(ByVal dict As IDictionary(Of K, HashSet(Of V)), key As K, value As V)

        If dict Is Nothing Then Throw New ArgumentNullException(NameOf(dict))

        Dim l As HashSet(Of V) = Nothing
        If dict.TryGetValue(key, l) = False Then
            l = New HashSet(Of V)
            dict.Add(key, l)
        End If

        l.Add(value)
    End Sub

    ''' <summary>
    ''' Like the HashSet overload, but a value added twice is stored twice.
    ''' </summary>
    Public Sub AddToCollection(Of K, V)(ByVal dict As IDictionary(Of K, List(Of V)), key As K, value As V)

        If dict Is Nothing Then Throw New ArgumentNullException(NameOf(dict))

        Dim l As List(Of V) = Nothing
        If dict.TryGetValue(key, l) = False Then
            l = New List(Of V)
            dict.Add(key, l)
        End If

        l.Add(value)
    End Sub

#End Region

    ''' <summary>
    ''' Creates an element in no namespace without attaching it; XMLAppendChildNode is what attaches
    ''' it.
    ''' </summary>
    Public Function XMLCreateNodeElement(ByRef xmlDoc As xml.XmlDocument, ByVal strElementName As String) As xml.XmlNode
        Return xmlDoc.CreateNode(xml.XmlNodeType.Element, strElementName, "")
    End Function

    ''' <summary>
    ''' SetNamedItem replaces an existing attribute of the same name rather than adding a second
    ''' one. The value is converted to String implicitly. xmlNode must be an element, since other
    ''' node kinds have no Attributes collection.
    ''' </summary>
    Public Sub XMLCreateAttribute(ByRef xmlDoc As xml.XmlDocument, ByRef xmlNode As xml.XmlNode, ByVal strAttributeName As String, ByVal varAttributeValue As Object)
        Dim xmlAttr As xml.XmlAttribute
        xmlAttr = xmlDoc.CreateAttribute(strAttributeName)
        xmlAttr.Value = varAttributeValue
        xmlNode.Attributes.SetNamedItem(xmlAttr)
    End Sub

    ''' <summary>
    ''' Creates an element, appends it as the last child of xmlParentNode and returns it, so callers
    ''' can nest further nodes under it.
    ''' </summary>
    Public Function XMLAppendChildNode(ByRef xmlDoc As xml.XmlDocument, ByRef xmlParentNode As xml.XmlNode, ByVal strNodeName As String) As xml.XmlNode
        Dim newNode As xml.XmlNode
        newNode = XMLCreateNodeElement(xmlDoc, strNodeName)
        xmlParentNode.AppendChild(newNode)
        XMLAppendChildNode = newNode
    End Function

    ''' <summary>
    ''' Like XMLAppendChildNode, but sets the text before appending and returns nothing. InnerText
    ''' escapes markup characters, so "&lt;" becomes text, not a child element.
    ''' </summary>
    Public Sub XMLAppendChildNode_String(ByRef xmlDoc As xml.XmlDocument, ByRef xmlParentNode As xml.XmlNode, ByVal strNodeName As String, ByVal strNodeValue As String)
        Dim newNode As xml.XmlNode
        newNode = XMLCreateNodeElement(xmlDoc, strNodeName)
        newNode.InnerText = strNodeValue
        xmlParentNode.AppendChild(newNode)
    End Sub

    ''' <summary>
    ''' Requests the quote from pricesRemote; the blank argument between ExpirationDate and
    ''' DateRequested takes its optional default.
    ''' </summary>
    Public Function GetOptionQuote(ByVal pricesRemote As CPricesRemote, _
                                         ByVal AccountNumber As String, _
                                         ByVal Symbol As String, _
                                         ByVal ExpirationDate As Date, _
                                         ByVal CutTime As TimeSpan?, _
                                         ByVal putInd As fxbOptionType, _
                                         ByVal StrikePrice As Double, _
                                         ByVal DateRequested As DateTime?, _
                                         ByVal Strategy As OptionStrategies, _
                                         ByVal Barrier As Double) As IOptionQuote

        Dim oQ = pricesRemote.AccountOptionQuote(AccountNumber, Symbol, putInd, _
                                                 StrikePrice, ExpirationDate, _
                                                 , DateRequested, Strategy, Barrier)
        ' The cut time is overwritten only when one is given and it differs from the time of day
        ' carried by the quote's ExpirationDate. Example: CutTime 10:00 with an expiration at
        ' 15:00 sets CutTime to 10:00, while an expiration at 10:00 leaves the quote as received.
        ' A Nothing quote is returned as is.
        If CutTime.HasValue Then
            If oQ IsNot Nothing AndAlso CutTime <> oQ.ExpirationDate.TimeOfDay Then
                oQ.CutTime = CutTime.GetValueOrDefault(TimeSpan.Zero)
            End If
        End If
        Return oQ

    End Function

#End Region


#Region "Site pages, login and configuration tags"

    Friend Const LOGIN_PAGE As String = "login"
    Friend Const LOGOFF_PAGE As String = "logoff"
    Friend Const VERSION_PAGE As String = "version"
    Friend Const LOCALES_PAGE As String = "locales"
    Friend Const TABPRIVS_PAGE As String = "tabprivs"
    Friend Const REPORTS_PAGE As String = "reports"
    Friend Const PERSON_PAGE As String = "person"
    Friend Const ORDER_PAGE As String = "order"
    Friend Const ERROR_RESPONSE_PREFIX As String = "ERROR:"
    Friend Const ERR_SOURCE As String = "BTLNET"
    Friend Const ERR_COULD_NOT_COMPLETE_REQUEST As String = "Could not complete the request"
    Friend Const ERR_SERVER_ERROR As String = "The server returned an error"
    Friend Const ERR_BRIDGETRADER_TIMEOUT_TXT As String = "BridgeTrader timeout"
    Friend Const ERR_BRIDGETRADER_DOWN_TXT As String = "BridgeTrader down"
    Friend Const ERR_BRIDGETRADER_CONNECT_TXT As String = "Cannot connect to BridgeTrader"
    Friend Const DefMinimumServerVersion As String = "0.0.0"

    Friend Const BTRErrorSource As String = "BTLNET.CBridgeTrader"
    Friend Const BTRLoginFailedDescr As String = "InvalidSession"
    Friend Const BTRInternalErrorDescr As String = "Internal server error"
    Friend Const BTRUserKey As String = "UserKey"
    Friend Const BTRSessionKey As String = "SessionKey"
    Friend Const BTRTabID As String = "id"
    Friend Const BTRTabUrl As String = "url"
    Friend Const BTRTabName As String = "name"
    Friend Const BTRConfigDLL As String = "BTLNET"
    Friend Const REMOTING_PORT_KEY As String = "RemotingPort"
    Friend Const FX_CALENDAR As String = "FxCalendar"
    Friend Const FX_ZONE_OFFSET As String = "FxZoneOffset"
    Friend Const XML_TAG_LABEL_BRIDGE_VERSION As String = "version"
    Friend Const XML_TAG_LABEL_BRIDGE_LOCALES_COUNTRY As String = "country"
    Friend Const XML_TAG_LABEL_BRIDGE_LOCALES_LANG As String = "lang"

    Friend Const ServerstagBaseCurr As String = "BaseCurrency"
    Friend Const ServerstagCompID As String = "CompanyID"
    Friend Const GroupNumberstagBaseCurr As String = "GroupNumber"
    Friend Const CanGroupTradestag As String = "CanGroupTrade"
    Friend Const canOverrideComm As String = "CanOverrideCommission"
    Friend Const TradeCashtag As String = "TradeCash"
    Friend Const LongFormstag As String = "LongForm"
    Friend Const CashRoundingLengthTag As String = "CashRoundingLength"
    Friend Const DisableOpenSellOptionsTag As String = "DisableOpenSellOptions"
    Friend Const IsDealerTag As String = "IsDealer"
    Friend Const IsDemostag As String = "IsDemo"
    Friend Const MarginPercentMaintenanceTag As String = "MarginPercentMaintenance"
    Friend Const MarginPercentMinimumTag As String = "MarginPercentMinimum"
    Friend Const MaxCommissiontag As String = "MaxCommission"
    Friend Const MaxOrder_Quantity As String = "MaxOrderQuantity"
    Friend Const OfficeNumberTag As String = "OfficeNumber"
    Friend Const PersonLevelTag As String = "PersonLevel"
    Friend Const PersonTypeTag As String = "PersonType"
    Friend Const TraderTypeTag As String = "TraderType"
    Friend Const PremiumChartsDownloadURLTag As String = "PremiumChartsDownloadURL"
    Friend Const PremiumChartsLoginTag As String = "PremiumChartsLogin"
    Friend Const PremiumChartsPasswordTag As String = "PremiumChartsPassword"
    Friend Const ChatURLTag As String = "ChatURL"
    Friend Const ChatSupportIDTag As String = "ChatSupportID"
    Friend Const PricingServerTag As String = "PricingServer"
    Friend Const PricingServer2Tag As String = "PricingServer2"
    Friend Const DirectRatesKeyTag As String = "DirectRatesKey"
    Friend Const DirectRatesKey2Tag As String = "DirectRatesKey2"
    Friend Const SiteNameTag As String = "SiteName"
    Friend Const SiteURLTag As String = "SiteURL"
    Friend Const UseExchangeRateTag As String = "UseExchangeRate"
    Friend Const OptionsWorksURLTag As String = "OptionsWorksURL"
    Friend Const OptionsWorksNameTag As String = "OptionsWorksName"
    Friend Const AskAboveBidIsMinimumSpreadTag As String = "AskAboveBidIsMinimumSpread"

    ''' <summary>
    ''' Text of the first element named tag anywhere under node, or defaultValue.
    ''' </summary>
    Friend Const SOURCE_NAME As String = "BTLNET.CBTPerson"
    Friend Const PERSON_INFO_ERROR As String = "Person information not available"
    Friend Const BROKER_ATTrib As String = "broker"
    Friend Const CLERK_ATTrib As String = "clerk"
    Friend Const FEE_ATTrib As String = "fee"
    Friend Const FIRSTNAME_ATTrib As String = "firstname"
    Friend Const LASTNAME_ATTrib As String = "lastname"
    Friend Const MIDDLENAME_ATTrib As String = "middlename"
    Friend Const OFFICENUM_ATTrib As String = "office"
    Friend Const LEVEL_ATTrib As String = "level"
    Friend Const PERSONNUM_ATTrib As String = "person"
    Friend Const PERSONTYPE_ATTrib As String = "type"
    Friend Const SUFFIX_ATTrib As String = "suffix"
    Friend Const TITLE_ATTrib As String = "title"
    Friend Const EMAIL_ATTrib As String = "email"

    ''' <summary>
    ''' A document's attributes are those of its root element.
    ''' </summary>
    Friend Function GetAttributeValue(ByVal xDoc As XmlDocument, ByVal vFieldname As String, Optional ByVal vDefaultValue As String = "") As String
        ' The CType to XmlNode is what selects the node overload; passing the value as an
        ' XmlDocument would bind this same overload again and recurse. A document with no root
        ' element has a Nothing DocumentElement, which the node overload does not check.
        Return GetAttributeValue(CType(xDoc.DocumentElement, XmlNode), vFieldname, vDefaultValue)
    End Function

    ''' <summary>
    ''' Reads an attribute of the root element as a Double. Missing, empty or unparsable text gives
    ''' vDefaultValue; ParseDouble's rules apply, so "1,5" reads as 15.
    ''' </summary>
    Friend Function GetAttributeValueN(ByVal xDoc As XmlDocument, ByVal vFieldname As String, ByVal vDefaultValue As Double) As Double
        Return ParseDouble(GetAttributeValue(xDoc, vFieldname, ""), vDefaultValue)
    End Function

    ''' <summary>
    ''' Integer version: "12" gives 12, while "12.5" or a missing attribute gives vDefaultValue.
    ''' </summary>
    Friend Function GetAttributeValueInt(ByVal xDoc As XmlDocument, ByVal vFieldname As String, ByVal vDefaultValue As Integer) As Integer
        Return ParseInteger(GetAttributeValue(xDoc, vFieldname, ""), vDefaultValue)
    End Function

    ''' <summary>
    ''' tag is placed after ".//" as XPath, so it may itself be a path such as "Server/Name". The
    ''' search covers all descendants of node, not node itself, and the first match in document
    ''' order wins. A Nothing node or no match gives defaultValue; an empty element gives "".
    ''' </summary>
    Friend Function XmlHelperSimpleGetValue(ByVal node As XmlNode, ByVal tag As String, Optional ByVal defaultValue As String = "") As String
        If node Is Nothing Then Return defaultValue
        Dim found As XmlNode = node.SelectSingleNode(".//" & tag)
        Return If(found Is Nothing, defaultValue, found.InnerText)
    End Function

    ''' <summary>
    ''' Finds the first element named tag anywhere in doc; a Nothing document or a missing tag gives
    ''' "".
    ''' </summary>
    Friend Function GetConfValue(ByVal doc As XmlDocument, ByVal tag As String) As String
        Return XmlHelperSimpleGetValue(doc, tag, "")
    End Function

    ''' <summary>
    ''' Missing, empty or unparsable values give defaultValue, following ParseInteger's rules.
    ''' </summary>
    Friend Function GetIntConfValue(ByVal doc As XmlDocument, ByVal tag As String, ByVal defaultValue As Integer) As Integer
        Return ParseInteger(GetConfValue(doc, tag), defaultValue)
    End Function

    ''' <summary>
    ''' Missing, empty or unparsable values give defaultValue, following ParseDouble's rules.
    ''' </summary>
    Friend Function GetDblConfValue(ByVal doc As XmlDocument, ByVal tag As String, ByVal defaultValue As Double) As Double
        Return ParseDouble(GetConfValue(doc, tag), defaultValue)
    End Function

    ''' <summary>
    ''' "1", "-1" and "true" (any case) are True, "0" and "false" False; anything else gives the default.
    ''' </summary>
    Friend Function GetBoolConfValue(ByVal doc As XmlDocument, ByVal tag As String, ByVal defaultValue As Boolean) As Boolean
        ' The trimmed text is tried first as a Boolean, then as a number where any nonzero value
        ' is True. So " TRUE " and "2" both give True, and "0.0" gives False. Text such as "yes",
        ' or a missing tag, gives defaultValue.
        Dim s As String = GetConfValue(doc, tag).Trim
        Dim b As Boolean
        If Boolean.TryParse(s, b) Then Return b
        If IsNumeric(s) Then Return CDbl(s) <> 0
        Return defaultValue
    End Function

    ''' <summary>
    ''' Integer from the first descendant element named key under doc; defaultValue when doc is
    ''' Nothing, the key is absent or the text does not parse.
    ''' </summary>
    Friend Function GetXmlInteger(ByVal doc As XmlNode, ByVal key As String, ByVal defaultValue As Integer) As Integer
        Return ParseInteger(XmlHelperSimpleGetValue(doc, key, ""), defaultValue)
    End Function

    ''' <summary>
    ''' The expression starts with "//", so it searches the whole document that contains doc, not
    ''' only doc's subtree, and returns the first element in document order whose attribute equals
    ''' value exactly. value is placed between single quotes in the expression, so it must not
    ''' contain one, or SelectSingleNode throws an XPathException.
    ''' </summary>
    Friend Function GetNodeFromAttribute(ByVal doc As XmlNode, ByVal attributeName As String, ByVal value As String) As XmlNode
        If doc Is Nothing Then Return Nothing
        Return doc.SelectSingleNode("//*[@" & attributeName & "='" & value & "']")
    End Function

    ''' <summary>
    ''' Invariant-culture parse that throws FormatException on text it cannot read; it reads back
    ''' what FormatDbDate writes, to the second.
    ''' </summary>
    Friend Function ParseDbDate(ByVal s As String) As DateTime
        Return DateTime.Parse(s, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Year-month-day with 24-hour time. Fractions of a second are dropped, so a round trip through
    ''' ParseDbDate loses milliseconds.
    ''' </summary>
    Friend Function FormatDbDate(ByVal d As DateTime) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Brings a Long into Integer range with Mod. The result keeps the sign of value and has a
    ''' magnitude below Integer.MaxValue, so CInt cannot overflow. Example: 2147483648 gives 1,
    ''' Integer.MaxValue itself gives 0, and -5 stays -5. Different inputs can give the same result.
    ''' </summary>
    Friend Function LongToIntegerNoOverflow(ByVal value As Long) As Integer
        Return CInt(value Mod Integer.MaxValue)
    End Function

    Friend Const btlQuote As String = """"
    Friend Const btlEquals As String = "="
    Friend Const btlTrue As String = "true"
    Friend Const btlFalse As String = "false"
    Friend Const btlSBridgeTraderReportServlet As String = "reportservlet"
    ''' <summary>
    ''' An error number from the same vbObjectError + n range as the 10009 and 10010 raised by the
    ''' position-type mapping.
    ''' </summary>
    Friend Const btlCommentsDateFuture As Integer = vbObjectError + 10020
    Friend Const XML_ATTR_ID As String = "id"
    Friend Const XML_ATTR_NAME As String = "name"
    Friend Const XML_ATTR_REPORT_ID As String = "reportid"
    ''' <summary>
    ''' btlAttrID and the next constant both equal XML_ATTR_REPORT_ID, so they name the same
    ''' attribute; btlAttrID is not XML_ATTR_ID.
    ''' </summary>
    Friend Const btlAttrID As String = XML_ATTR_REPORT_ID
    Friend Const btlAttrReportID As String = XML_ATTR_REPORT_ID
    Friend Const btlAttrReportName As String = "reportname"
    Friend Const btlAttrTarget As String = "target"
    Friend Const btlAttrServletTarget As String = "servlettarget"
    Friend Const btlAttrHidden As String = "hidden"
    Friend Const btlAttrAllowEnterPersonNumber As String = "allowenterpersonnumber"
    Friend Const btlAttrDefaultPersonNumber As String = "defaultpersonnumber"
    Friend Const btlAttrDay As String = "day"
    Friend Const btlAttrMonth As String = "month"
    Friend Const btlAttrYear As String = "year"
    Friend Const btlAttrSnapShot As String = "snapshot"
    Friend Const btlAttrDate As String = "date"
    Friend Const btlAttrSessionID As String = "sessionid"
    Friend Const btlAttrPersonNumber As String = "personnumber"
    Friend Const btlAttrReportCoverage As String = "reportcoverage"
    Friend Const btlAttrOfficeNumber As String = "officenumber"
    Friend Const btlAttrCredentialKey As String = "credentialkey"

    ''' <summary>
    ''' Forwards to GetAttributeValue, so the result is trimmed and node must not be Nothing.
    ''' </summary>
    Friend Function GetXmlAttribute(ByVal node As XmlNode, ByVal name As String, ByVal defaultValue As String) As String
        Return GetAttributeValue(node, name, defaultValue)
    End Function

    ''' <summary>The attribute's text, or the default (of the caller's type) when it is absent.</summary>
    Friend Function GetAttribute(ByVal node As XmlNode, ByVal name As String, ByVal defaultValue As Object) As Object
        ' Unlike GetAttributeValue, the value is not trimmed, and a Nothing or empty name returns
        ' defaultValue without reading node. The result is either the attribute's String or the
        ' default object as given, so callers convert it themselves.
        Dim a As XmlAttribute = If(String.IsNullOrEmpty(name), Nothing, node.Attributes(name))
        Return If(a Is Nothing, defaultValue, a.Value)
    End Function

    Friend Sub SetAttribute(ByVal node As XmlNode, ByVal name As String, ByVal value As String)
        ' node must be an XmlElement, or the cast throws InvalidCastException; an existing
        ' attribute with that name is overwritten.
        CType(node, XmlElement).SetAttribute(name, value)
    End Sub

    ''' <summary>
    ''' Maps daily, monthly, yearly and current coverage to the day, month, year and snapshot
    ''' attribute names; every other value gives "".
    ''' </summary>
    Friend Function GetReportCoverageAttribute(ByVal coverage As BridgeTraderInterfaces.BridgeTraderReportCoverages) As String
        Select Case coverage
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.btlReportCoverageDaily : Return btlAttrDay
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.btlReportCoverageMonthly : Return btlAttrMonth
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.btlReportCoverageYearly : Return btlAttrYear
            Case BridgeTraderInterfaces.BridgeTraderReportCoverages.btlReportCoverageCurrent : Return btlAttrSnapShot
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Date part only, as year-month-day in the invariant culture; no quote characters are added
    ''' around it.
    ''' </summary>
    Friend Function DateToDBDateWithoutQuote(ByVal d As Date) As String
        Return d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The message string table is not shipped: like the obfuscator's string stores, it returns
    ''' the id as text.
    ''' </summary>
    Friend Function str(ByVal id As Integer) As String
        Return CStr(id)
    End Function

#End Region

    Friend NotInheritable Class BTConstants
        Friend Const BLSConfigIdentifier As String = "BLS"
    End Class

    Friend Class ConfigTags
        ''' <summary>
        ''' The start text is TagPrefix followed by the opening Envelope and Body elements, and
        ''' SoapEnvelopeEnd closes them in reverse order, so whatever is placed between the two
        ''' becomes the body's content.
        ''' </summary>
        Friend Shared ReadOnly SoapEnvelopeStart As String = TagPrefix & "<env:Envelope xmlns:env='http://www.w3.org/2003/05/soap-envelope'>" & "<env:Body>"
        Friend Shared ReadOnly SoapEnvelopeEnd As String = "</env:Body>" & "</env:Envelope>"

        Friend Shared ReadOnly FileFormatsTag As String = "fxbFileFormats"
        Friend Shared ReadOnly FileTag As String = "File"
        Friend Shared ReadOnly ConfigurationFileTag As String = "ConfigurationFile"
        Friend Shared ReadOnly UrlAttribute As String = "url"
        Friend Shared ReadOnly TimeoutAttribute As String = "timeout"

        Friend Shared ReadOnly TradeLogDelegatesTag As String = "TradeLogDelegates"
        Friend Shared ReadOnly TradeLogsTag As String = "TradeLogs"
        Friend Shared ReadOnly FileFormatTag As String = "fxbFileFormat"
        Friend Shared ReadOnly FilenameAttribute As String = "filename"
        Friend Shared ReadOnly MiddleWaresTag As String = "MiddleWares"
        Friend Shared ReadOnly MiddleWareTag As String = "MiddleWare"
        Friend Shared ReadOnly ConnectionAttribute As String = "connection"

        Friend Shared ReadOnly SynchronizersTag As String = "Synchronizers"
        Friend Shared ReadOnly SynchronizerCloseTag As String = """/"">" & "synchronizer"
        Friend Shared ReadOnly SynchronizerTag As String = "synchronizer"
        Friend Shared ReadOnly SynchronizerTagAttribute As String = "tag"

        Friend Shared ReadOnly LinksSpecsTag As String = "LinksSpecs"
        Friend Shared ReadOnly LinksSpecCloseTag As String = """/"">" & "linksSpec"
        Friend Shared ReadOnly LinksSpecTag As String = "linksSpec"
        Friend Shared ReadOnly LinksSpecTagAttribute As String = "tag"

        Friend Shared ReadOnly CrossRateDefinitionsTag As String = "CrossRateDefinitions"
        Friend Shared ReadOnly CrossRateDefinitionTag As String = "crossRateDefinition"

        Friend Shared ReadOnly ParsingAllowedTag As String = "ParsingAllowed"
        Friend Shared ReadOnly QuotePublicationAllowedTag As String = "QuotePublicationAllowed"
        Friend Shared ReadOnly TradingAllowedTag As String = "TradingAllowed"
        Friend Shared ReadOnly MinimumLmaxTag As String = "MinimumLmax"

        Friend Shared ReadOnly HubLogsTag As String = "HubLogs"
        Friend Shared ReadOnly HubLogTag As String = "HubLog"

        Friend Shared ReadOnly QuoteLogsTag As String = "QuoteLogs"
        Friend Shared ReadOnly QuoteLogTag As String = "QuoteLog"
        ''' <summary>
        ''' Relative descendant paths for SelectSingleNode on one QuoteLog node: ".//Date" finds the
        ''' first Date element at any depth below it.
        ''' </summary>
        Friend Shared ReadOnly QuoteLogDatePath As String = ".//" & "Date"
        Friend Shared ReadOnly QuoteLogTextPath As String = ".//" & "Text"

        Friend Shared ReadOnly TickHistoricalLogTag As String = "TickHistoricalLog"

        Friend Shared ReadOnly SendTradeLogOnMiddlewareErrorTag As String = "SendTradeLogOnMiddlewareError"
        Friend Shared ReadOnly RemoteServersTag As String = "RemoteServers"

        Friend Shared ReadOnly RemotePricersDeletedTag As String = "RemotePricersDELETED"
        Friend Shared ReadOnly RemoteTradersDeletedTag As String = "RemoteTradersDELETED"

        Friend Shared ReadOnly BrokersTag As String = "Brokers"
        Friend Shared ReadOnly BrokerTag As String = "Broker"
        Friend Shared ReadOnly AccountsTag As String = "Accounts"
        Friend Shared ReadOnly AccountTag As String = "Account"

        Friend Shared ReadOnly ConfigTag As String = "Config"
        Friend Shared ReadOnly LogConfigTag As String = "LogConfig"

    End Class

End Module

''' <summary>
''' Names order types in JSON by their class name alone ("$type": "COrderOpenSpot"), so the server
''' need not know this assembly; on the wire the marker is "__type".
''' </summary>
Friend Class JsonSerializationBinder
    Implements Newtonsoft.Json.Serialization.ISerializationBinder

    ''' <summary>
    ''' Writes only the class name as the type marker, with no assembly, so any namespace is lost on
    ''' the wire; BindToType later has to find the type by that bare name.
    ''' </summary>
    Public Sub BindToName(serializedType As Type, ByRef assemblyName As String, ByRef typeName As String) Implements Newtonsoft.Json.Serialization.ISerializationBinder.BindToName
        assemblyName = Nothing
        typeName = serializedType.Name
    End Sub

    Public Function BindToType(assemblyName As String, typeName As String) As Type Implements Newtonsoft.Json.Serialization.ISerializationBinder.BindToType
        ' Looks the name up among GetOrderKnownTypes by simple Name; if two known types share a
        ' name, the first one wins. Otherwise Type.GetType is called with throwOnError True, so a
        ' name that does not resolve raises an exception instead of returning Nothing. A bare
        ' class name resolves there only for a type whose full name has no namespace.
        Return If(GetOrderKnownTypes().FirstOrDefault(Function(t) t.Name = typeName), Type.GetType(typeName, True))
    End Function

    Friend Shared Function AdjustTypeNames(ByVal json As String, ByVal toWire As Boolean) As String
        ' Plain text replace of the exact sequence "$type": (quote, name, quote, colon, no space),
        ' which matches JsonConvert's unindented output. toWire True renames the marker to
        ' "__type" for output; False restores "$type" so Newtonsoft recognises it on input.
        If toWire Then Return json.Replace("""$type"":", """__type"":")
        Return json.Replace("""__type"":", """$type"":")
    End Function
End Class
