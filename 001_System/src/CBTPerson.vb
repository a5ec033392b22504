' Exposes one person's profile, read from an XML string, through the IBridgeTraderPerson
' interface. Initialize must run before any property is read, because every getter reads from the
' document it loads and the public constructor leaves that document unset. Each getter looks its
' attribute up again on every call, so nothing is cached. String fields go through
' GetAttributeValue, and the numeric ones go through variants that take 0 as an extra argument.
Imports BridgeTraderInterfaces
Imports System.Runtime.InteropServices
Imports System.Xml


<ProgId("BTLNET.CBTPerson")> _
Public Class CBTPerson
    Implements IBridgeTraderPerson

    ''' <summary>
    ''' Stays Nothing until Initialize runs, and is replaced on each later Initialize call.
    ''' </summary>
    Private m_xdoc As XmlDocument

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Two failures take the same path: XML that will not parse, and a root element with no
    ''' children. Both end in one Err.Raise with SOURCE_NAME and PERSON_INFO_ERROR, so a caller
    ''' cannot tell which one happened.
    ''' </summary>
    Friend Sub Initialize(ByVal xml As String)
        Dim Loadedit As Boolean

        Try
            m_xdoc = New XmlDocument
            m_xdoc.LoadXml(xml)
            ' The document's root element is taken as the profile, and one with no children counts
            ' as empty.
            If m_xdoc.DocumentElement.ChildNodes.Count = 0 Then
                Loadedit = True
            End If
        Catch ex As Exception
            ' The parse exception itself is dropped here; only the flag carries the failure on to
            ' the Err.Raise below.
            Loadedit = True
        End Try
        If Loadedit Then
            Err.Raise(-2147211498, SOURCE_NAME, PERSON_INFO_ERROR)
        End If
    End Sub

    Private ReadOnly Property Broker() As String Implements IBridgeTraderPerson.Broker
        Get
            Return GetAttributeValue(m_xdoc, BROKER_ATTrib)
        End Get
    End Property

    ''' <summary>
    ''' commType is not used, so every commission type returns the same Fee value.
    ''' </summary>
    Private Function DefaultCommission(ByVal commType As BridgeTraderCommissionType) As Double Implements IBridgeTraderPerson.DefaultCommission
        Return Fee
    End Function

    Private ReadOnly Property Clerk() As String Implements IBridgeTraderPerson.Clerk
        Get
            Return GetAttributeValue(m_xdoc, CLERK_ATTrib)
        End Get
    End Property

    Private ReadOnly Property Fee() As Double Implements IBridgeTraderPerson.Fee
        Get
            Return GetAttributeValueN(m_xdoc, FEE_ATTrib, 0)
        End Get
    End Property

    Private ReadOnly Property FirstName() As String Implements IBridgeTraderPerson.FirstName
        Get
            Return GetAttributeValue(m_xdoc, FIRSTNAME_ATTrib)
        End Get
    End Property

    Private ReadOnly Property LastName() As String Implements IBridgeTraderPerson.LastName
        Get
            Return GetAttributeValue(m_xdoc, LASTNAME_ATTrib)
        End Get
    End Property

    Private ReadOnly Property MiddleName() As String Implements IBridgeTraderPerson.MiddleName
        Get
            Return GetAttributeValue(m_xdoc, MIDDLENAME_ATTrib)
        End Get
    End Property

    Private ReadOnly Property OfficeNumber() As String Implements IBridgeTraderPerson.OfficeNumber
        Get
            Return GetAttributeValue(m_xdoc, OFFICENUM_ATTrib)
        End Get
    End Property

    Private ReadOnly Property PersonLevel() As Integer Implements IBridgeTraderPerson.PersonLevel
        Get
            Return GetAttributeValueInt(m_xdoc, LEVEL_ATTrib, 0)
        End Get
    End Property

    Private ReadOnly Property PersonNumber() As String Implements IBridgeTraderPerson.PersonNumber
        Get
            Return GetAttributeValue(m_xdoc, PERSONNUM_ATTrib)
        End Get
    End Property

    Private ReadOnly Property PersonType() As BridgeTraderPersonTypes Implements IBridgeTraderPerson.PersonType
        Get
            ' The stored integer is cast to the enum with no range check, so a number outside
            ' BridgeTraderPersonTypes comes back as an unnamed enum value rather than raising an
            ' error.
            Return CType(GetAttributeValueInt(m_xdoc, PERSONTYPE_ATTrib, 0), BridgeTraderPersonTypes)
        End Get
    End Property

    Private ReadOnly Property Suffix() As String Implements IBridgeTraderPerson.Suffix
        Get
            Return GetAttributeValue(m_xdoc, SUFFIX_ATTrib)
        End Get
    End Property

    Private ReadOnly Property Title() As String Implements IBridgeTraderPerson.Title
        Get
            Return GetAttributeValue(m_xdoc, TITLE_ATTrib)
        End Get
    End Property

    Private ReadOnly Property Email() As String Implements IBridgeTraderPerson.Email
        Get
            Return GetAttributeValue(m_xdoc, EMAIL_ATTrib)
        End Get
    End Property


End Class
