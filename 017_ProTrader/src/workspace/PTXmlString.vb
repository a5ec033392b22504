' Converts objects to and from XML text using XmlSerializer, with UTF-8 bytes in a MemoryStream as
' the intermediate form; Deserialize reverses Serialize and needs the matching type.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text

Namespace workspace
Public Class PTXmlString
    Public Function Serialize(ByRef obj As Object) As String

        Dim stream As MemoryStream = New MemoryStream()
        Dim writer As XmlTextWriter = New XmlTextWriter(stream, System.Text.Encoding.UTF8)
        ' Serializer is built from the runtime type, so a null obj throws here; pass that same
        ' type to Deserialize.
        Dim serializer As XmlSerializer = New XmlSerializer(obj.GetType)
        serializer.Serialize(writer, obj)
        Return UTF8ByteArrayToString(stream.ToArray())

    End Function

    Public Function Deserialize(ByVal value As String, ByVal type As Type) As Object

        Dim serializer As XmlSerializer = New XmlSerializer(type)
        Dim stream As MemoryStream = New MemoryStream(StringToUTF8ByteArray(value))
        Dim writer As XmlTextWriter = New XmlTextWriter(stream, System.Text.Encoding.UTF8)
        ' Reads straight from the byte stream holding the UTF-8 encoding of value.
        Return serializer.Deserialize(stream)

    End Function

    ''' <summary>
    ''' UTF-8 decoding, the inverse of StringToUTF8ByteArray.
    ''' </summary>
    Protected Function UTF8ByteArrayToString(ByVal characters() As Byte) As String
        Dim encoding As UTF8Encoding = New UTF8Encoding
        Dim constructedString As String = encoding.GetString(characters)
        Return (constructedString)
    End Function

    Protected Function StringToUTF8ByteArray(ByVal pXmlString As String) As Byte()
        Dim encoding As UTF8Encoding = New UTF8Encoding
        Dim byteArray() As Byte = encoding.GetBytes(pXmlString)
        Return byteArray
    End Function
End Class
End Namespace
