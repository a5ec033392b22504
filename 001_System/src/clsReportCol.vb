' Builds a two-level report catalogue from the XML text returned by the connector's Reports call.
' The catalogue holds categories keyed by their ID attribute, and each category holds its reports.
' CReportCatCol starts the load on a background delegate through lzInit, and UnLoad waits until
' that load has finished. Each child node of the document element becomes a new category or reuses
' an existing one, and the node is passed to that category's CReportCol.Read. Callers see the data
' only through the read-only interface members.
Option Strict Off
Option Explicit On

Imports System.Xml

<System.Runtime.InteropServices.ProgId("BTLNET.CReportCatCol")> _
Public Class CReportCatCol
    Implements BridgeTraderInterfaces.IReportCategoryCollection
    Private mCol As Collection

#Region "Asynchrone Initialisierung"
    'ReportEngine asynchron initiaisieren
    Private Delegate Sub DLazInit(ByRef bt As BridgeTraderInterfaces.IBridgeTrader)
    Private aLzInit As DLazInit

    ''' <summary>
    ''' Handle of the pending load; the callback clears it on completion, so UnLoad finds Nothing
    ''' once loading is done.
    ''' </summary>
    Private RLazInit As IAsyncResult

    Public Sub New()
        mCol = New Collection
    End Sub

    ''' <summary>
    ''' Queues lzInitAsync on the thread pool and returns at once; s is passed both as the argument
    ''' and as the async state so the callback and UnLoad can get it back.
    ''' </summary>
    Friend Sub lzInit(ByRef s As BridgeTraderInterfaces.IBridgeTrader)
        aLzInit = New DLazInit(AddressOf lzInitAsync)
        Do
            RLazInit = aLzInit.BeginInvoke(s, AddressOf lzInitCallback, s)
        Loop While False
    End Sub
    ''' <summary>
    ''' Blocks until a pending load has finished, then calls EndInvoke to complete the asynchronous
    ''' call.
    ''' </summary>
    Friend Sub UnLoad()
        Dim myResult As IAsyncResult = RLazInit
        If myResult Is Nothing Then Exit Sub
        ' Spins without sleeping until IsCompleted becomes true.
        Do Until myResult.IsCompleted
        Loop
        Dim myDelegate As DLazInit = CType(CType(myResult, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, DLazInit)
        myDelegate.EndInvoke(CType(myResult.AsyncState, BridgeTraderInterfaces.IBridgeTrader), myResult)
    End Sub
    Private Sub lzInitCallback(ByVal s As System.IAsyncResult)
        ' Runs after the load finishes; the async state must be a CBridgeTrader for this cast to
        ' work.
        CType(s.AsyncState, CBridgeTrader).Log("Lesen der Reports beendet", MidebexLogger.LogLevel.Debug, False)
        aLzInit = Nothing
        RLazInit = Nothing
    End Sub
#End Region

    Private Sub lzInitAsync(ByRef s As BridgeTraderInterfaces.IBridgeTrader)
        Dim myReports As String
        Dim myReport As CReportCategory

        ' A fresh collection makes each load start empty.
        mCol = New Collection

        'Default-Reports laden
        myReports = CType(s, CBridgeTrader).BTConnector.Reports()

        Dim myXML As New XmlDocument

        Try
            myXML.LoadXml(myReports)

            ' Nodes sharing an ID share one category; for example, two nodes with ID "A" give one
            ' category "A" whose report collection is fed by both nodes.
            For Each myCatNode As XmlNode In myXML.DocumentElement.ChildNodes
                myReport = Nothing
                Try
                    Dim myCatxID As String = GetXmlAttribute(myCatNode, XML_ATTR_ID, "")
                    ' Contains guards the keyed lookup; if the lookup fails, myReport stays
                    ' Nothing and a new category is created below.
                    If mCol.Contains(myCatxID) Then
                        If Not mCol(myCatxID) Is Nothing Then
                            myReport = CType(mCol(GetXmlAttribute(myCatNode, XML_ATTR_ID, "")), CReportCategory)
                        End If
                    End If
                Catch ex As Exception

                End Try
                If myReport Is Nothing Then
                    myReport = New CReportCategory
                    ' Keying by ID is what lets later nodes with the same ID find this category in
                    ' the check above.
                    mCol.Add(myReport, GetXmlAttribute(myCatNode, XML_ATTR_ID, ""), Nothing, Nothing)
                    myReport.prvID = GetXmlAttribute(myCatNode, XML_ATTR_ID, "")
                    myReport.prvName = GetXmlAttribute(myCatNode, XML_ATTR_NAME, "")
                End If
                ' The cast depends on Reports being a CReportCol, which the CReportCategory
                ' constructor sets up.
                DirectCast(CType(myReport, BridgeTraderInterfaces.IReportCategory).Reports, CReportCol).Read(myCatNode, s)
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Function Count() As Integer Implements BridgeTraderInterfaces.IReportCategoryCollection.Count
        Count = mCol.Count

    End Function
    ''' <summary>
    ''' Index may be a 1-based position or an ID key, since Collection accepts both.
    ''' </summary>
    Private ReadOnly Property Item(ByVal Index As Object) As BridgeTraderInterfaces.IReportCategory Implements BridgeTraderInterfaces.IReportCategoryCollection.Item
        Get
            Return CType(mCol(Index), BridgeTraderInterfaces.IReportCategory)
        End Get
    End Property

End Class

<System.Runtime.InteropServices.ProgId("BTLNET.CReportCategory")> _
Public Class CReportCategory
    Implements BridgeTraderInterfaces.IReportCategory

    Private mReportCol As BridgeTraderInterfaces.IReportCollection
    Private mID As String
    Private mName As String

    Public Sub New()
        mReportCol = New CReportCol
    End Sub


    ''' <summary>
    ''' Stops at the first report that is not hidden, so the category counts as hidden only if all
    ''' its reports are hidden; an empty category yields False, the Boolean default.
    ''' </summary>
    Private ReadOnly Property Hidden() As Boolean Implements BridgeTraderInterfaces.IReportCategory.Hidden
        Get
            Dim myIndex, myMaxIndex As Integer
            Dim myHidden As Boolean


            myMaxIndex = mReportCol.Count

            myIndex = 1
            Do While myIndex <= myMaxIndex

                myHidden = mReportCol.Item(myIndex).Hidden

                If Not myHidden Then Exit Do

                myIndex = myIndex + 1
            Loop

            Return myHidden

        End Get
    End Property
    Private ReadOnly Property ID() As String Implements BridgeTraderInterfaces.IReportCategory.ID
        Get
            ID = mID
        End Get
    End Property
    Private ReadOnly Property Name() As String Implements BridgeTraderInterfaces.IReportCategory.Name
        Get
            Name = mName
        End Get
    End Property
    Private ReadOnly Property Reports() As BridgeTraderInterfaces.IReportCollection Implements BridgeTraderInterfaces.IReportCategory.Reports
        Get
            Reports = mReportCol
        End Get
    End Property

    ''' <summary>
    ''' Only the loader in CReportCatCol sets this, while building the category.
    ''' </summary>
    Friend WriteOnly Property prvID() As String
        Set(ByVal Value As String)
            mID = Value
        End Set
    End Property

    Friend WriteOnly Property prvName() As String
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property
End Class

<System.Runtime.InteropServices.ProgId("BTLNET.CReportCol")> _
Public Class CReportCol
    Implements BridgeTraderInterfaces.IReportCollection
    Private mCol As Collection

    Public Sub New()
        mCol = New Collection
    End Sub

    Private Function Count() As Integer Implements BridgeTraderInterfaces.IReportCollection.Count
        Count = mCol.Count
    End Function
    Private ReadOnly Property Item(ByVal Index As Object) As BridgeTraderInterfaces.IReport Implements BridgeTraderInterfaces.IReportCollection.Item
        Get
            Return CType(mCol(Index), BridgeTraderInterfaces.IReport)
        End Get
    End Property

    ''' <summary>
    ''' Adds at most one report per node, keyed by the node's report ID attribute; a node without
    ''' that attribute adds nothing, and CReport.Init fills the report from the same node.
    ''' </summary>
    Friend Sub Read(ByRef mCatNode As XmlNode, ByVal s As BridgeTraderInterfaces.IBridgeTrader)
        Dim myReport As CReport
        If Len(GetXmlAttribute(mCatNode, XML_ATTR_REPORT_ID, "")) > 0 Then
            Do
                myReport = New CReport
                mCol.Add(myReport, GetXmlAttribute(mCatNode, XML_ATTR_REPORT_ID, ""), Nothing, Nothing)
                Do
                    myReport.Init(mCatNode, s)
                Loop While False
            Loop While False
        End If
    End Sub

End Class
