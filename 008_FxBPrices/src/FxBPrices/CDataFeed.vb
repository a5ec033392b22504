' Stores data feed records (name, source ID, processing class name and description) and lets a
' list of them be fetched by position, by name or by source ID. Add appends a feed to the list and
' records its list index under both its name and its source ID in two hash tables. All three
' lookups therefore return the same stored object. An unknown name or source ID raises
' KeyNotFoundException.
Option Strict Off


Namespace FxBPrices
Public Class CDataFeed
   Private sName As String = ""
   ''' <summary>
   ''' Stays -99 when the parameterless constructor is used and no source ID is set.
   ''' </summary>
   Private nSourceID As Integer = -99
   Private sProcessClassName As String = ""
   Private sDescription As String = ""

   Public Sub New()
   End Sub
   Public Sub New(ByVal Name As String, ByVal SourceID As Integer, ByVal sProcClassName As String, ByVal Desc As String)
      sName = Name
      nSourceID = SourceID
      sProcessClassName = sProcClassName
      sDescription = Desc
   End Sub

   Public Property Name() As String
      Get
         Name = sName
      End Get
      Set(ByVal Value As String)
         sName = Value
      End Set
   End Property

   Public Property SourceID() As Integer
      Get
         SourceID = nSourceID
      End Get
      Set(ByVal Value As Integer)
         nSourceID = Value
      End Set
   End Property

   Public Property ProcessClassName() As String
      Get
         ProcessClassName = sProcessClassName
      End Get
      Set(ByVal Value As String)
         sProcessClassName = Value
      End Set
   End Property

   Public Property Description() As String
      Get
         Description = sDescription
      End Get
      Set(ByVal Value As String)
         sDescription = Value
      End Set
   End Property

End Class

Public Class CDataFeedsCollection
   Private existinDataFeeds As ArrayList
   Private DataFeedNamesMapping As Hashtable
   Private DataFeedSourceIDMapping As Hashtable

   Public Sub New()
      existinDataFeeds = New ArrayList()
      DataFeedNamesMapping = New Hashtable()
      DataFeedSourceIDMapping = New Hashtable()
   End Sub

   Public Sub Add(ByVal DataFeed As CDataFeed)
      ' ArrayList.Add returns the new element's index, for example 0 for the first feed and 1 for
      ' the second. If a feed is added with a name or source ID already present, the key now
      ' points to the new index, and the older feed can only be reached by position.
      DataFeedNamesMapping.Item(DataFeed.Name) = existinDataFeeds.Add(DataFeed)
      DataFeedSourceIDMapping.Item(DataFeed.SourceID) = DataFeedNamesMapping.Item(DataFeed.Name)
   End Sub

   Public Function Item(ByVal Index As Object) As CDataFeed
      Dim index1 As Integer
      ' Any numeric value, including a string such as "2", is treated as a list position, so a
      ' feed with a numeric name can't be fetched by name. The implicit conversion to Integer
      ' relies on Option Strict Off.
      If IsNumeric(Index) Then
         index1 = Index
      Else
         If Not DataFeedNamesMapping.ContainsKey(Index) Then
            Throw New System.Collections.Generic.KeyNotFoundException("No data feed has this name.")
         End If
         index1 = DataFeedNamesMapping.Item(Index)
      End If
      Return CType(existinDataFeeds(index1), CDataFeed)
   End Function

   Public Function ItemBySourceID(ByVal SourceID As Integer) As CDataFeed
      If Not DataFeedSourceIDMapping.ContainsKey(SourceID) Then
         Throw New System.Collections.Generic.KeyNotFoundException("No data feed has this source number.")
      End If
      Dim index1 As Integer = DataFeedSourceIDMapping.Item(SourceID)
      Return CType(existinDataFeeds(index1), CDataFeed)
   End Function

   Public ReadOnly Property Count() As Integer
      Get
         Return existinDataFeeds.Count()
      End Get
   End Property

End Class

End Namespace
