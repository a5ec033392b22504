' Describes workspace template files and collects them into dealer and general lists.
' PTWorkspaceTemplates.Load scans a Dealer and a General subfolder for .pwx files, wraps each one
' in a PTWorkspaceTemplate, and then puts a blank template first in the general list. A template's
' Description is read from XML on every access. It comes from the template file itself, or, for
' the blank template, from the configured default styles file.
Option Explicit On 

Namespace workspace
    Public Class PTWorkspaceTemplate
        Protected mName As String
        Protected mFileName As String
        Protected mType As PTTemplateType
        ''' <summary>
        ''' True only for a template made by the parameterless constructor. Such a template has no
        ''' file and takes its description from the default styles file.
        ''' </summary>
        Protected mIsBlank As Boolean

        Public Enum PTTemplateType
            general
            dealer
        End Enum

        Public Property name() As String
            Get
                Return mName
            End Get

            Set(Value As String)
                mName = Value
            End Set
        End Property

        Public Property fileName() As String
            Get
                Return mFileName
            End Get

            Set(Value As String)
                mFileName = Value
            End Set
        End Property

        Public Property templateType() As PTTemplateType
            Get
                Return mType
            End Get

            Set(Value As PTTemplateType)
                mType = Value
            End Set
        End Property

        Public ReadOnly Property isBlank() As Boolean
            Get
                Return mIsBlank
            End Get
        End Property

        ''' <summary>
        ''' Loads the XML again on each read and returns the inner text of the first matching
        ''' element. Any failure, such as a missing file or malformed XML, is swallowed and gives an
        ''' empty string. A document without the element also gives an empty string.
        ''' </summary>
        ReadOnly Property Description() As String
            Get
                Dim doc As New Xml.XmlDocument
                Dim descriptionText As String = ""
                Try
                    Dim strQuery As String = "//templateDescription"
                    If mIsBlank Then
                        doc.Load(Main.Main.config.defaultStylesFile)
                        strQuery = "//blankTemplateDescription"
                    Else
                        doc.Load(fileName)
                    End If
                    If Not doc Is Nothing Then
                        Dim elRoot As Xml.XmlNode = doc.SelectSingleNode(strQuery)
                        If elRoot IsNot Nothing Then
                            descriptionText = elRoot.InnerText
                        End If
                    End If
                Catch ex As Exception

                End Try
                Return descriptionText
            End Get
        End Property

        ''' <summary>
        ''' Blank template: the type is left at its default value, general.
        ''' </summary>
        Public Sub New()
            mIsBlank = True
            mFileName = ""
            mName = ""
        End Sub

        Public Sub New(ByVal fileName As String, ByVal templateType As PTTemplateType, Optional ByVal name As String = "")
            Me.fileName = fileName
            mType = templateType
            mIsBlank = False
            ' Without a name, the file name minus its last extension is used. For a path ending in
            ' Desk.v2.pwx that gives Desk.v2. Because pos must be greater than 0, a file named
            ' .pwx keeps its whole name.
            If name <> "" Then
                Me.name = name
            Else
                Dim fi As New System.IO.FileInfo(fileName)
                Dim pos As Integer = fi.Name.LastIndexOf(".")
                If pos > 0 Then
                    Me.name = fi.Name.Substring(0, pos)
                Else
                    Me.name = fi.Name
                End If
            End If
        End Sub

    End Class

    Public Class PTWorkspaceTemplates
        Protected mGeneral As New ArrayList
        Protected mDealer As New ArrayList
        Protected Const mGeneralFolderName As String = "General"
        Protected Const mDealerFolderName As String = "Dealer"

        ReadOnly Property general() As ArrayList
            Get
                Return mGeneral
            End Get
        End Property

        ReadOnly Property dealer() As ArrayList
            Get
                Return mDealer
            End Get
        End Property

        ''' <summary>
        ''' The list is cleared only when the folder exists, so a missing folder leaves its previous
        ''' entries in place. File order follows Directory.GetFiles, which does not promise any
        ''' particular order.
        ''' </summary>
        Protected Sub UpdateTemplatesFromFolder(ByVal path As String, ByRef list As ArrayList, ByVal templateType As PTWorkspaceTemplate.PTTemplateType)
            If System.IO.Directory.Exists(path) Then
                Dim files As String() = System.IO.Directory.GetFiles(path, "*.pwx")
                list.Clear()
                For Each file As String In files
                    list.Add(New PTWorkspaceTemplate(file, templateType))
                Next
            End If
        End Sub

        ''' <summary>
        ''' rootFolder must end with a path separator, because the subfolder names are appended to
        ''' it directly. The blank template is inserted after the general folder has been read, so
        ''' it ends up at index 0.
        ''' </summary>
        Public Sub Load(ByVal rootFolder As String)
            Dim path As String = rootFolder + "Dealer\"
            UpdateTemplatesFromFolder(path, mDealer, PTWorkspaceTemplate.PTTemplateType.dealer)
            path = rootFolder + "General\"
            UpdateTemplatesFromFolder(path, mGeneral, PTWorkspaceTemplate.PTTemplateType.general)
            mGeneral.Insert(0, New PTWorkspaceTemplate())
        End Sub
    End Class
End Namespace
