Imports System.IO
Imports System.Xml.Serialization

Namespace Base
    ''' <summary>
    ''' The dealer's deal feed: each DealCreated message of the bridge (queryresults rows) is kept while the
    ''' flow runs and passed on to the listeners of OnUpdate.
    ''' </summary>
    Public Class PTTransactionListing
        Implements IDisposable

        ''' <summary>
        ''' Handlers receive the list that was just parsed, not mList; mList holds its own
        ''' references to the items.
        ''' </summary>
        Public Event OnUpdate(ByRef transactions As List(Of PTTransListingItem))

        ''' <summary>
        ''' Also serves as the lock object for mFlowing.
        ''' </summary>
        Private ReadOnly mList As New ArrayList
        Private mFlowing As Boolean
        Private Shared ReadOnly mSerializer As New XmlSerializer(GetType(PTXmlTransListingItem))

        Public Sub New(ByVal app As PTApplication)
        End Sub

        Public Sub StartDealFlow()
            SyncLock mList
                ' Starting again discards deals kept from an earlier flow.
                mList.Clear()
                mFlowing = True
            End SyncLock
        End Sub

        Public Sub StopDealFlow()
            SyncLock mList
                mFlowing = False
                mList.Clear()
            End SyncLock
        End Sub

        Public ReadOnly Property TransactionListCopy As ArrayList
            Get
                SyncLock mList
                    ' A shallow copy, so callers can change the copy freely, but its items are the
                    ' same objects that mList holds.
                    Return CType(mList.Clone(), ArrayList)
                End SyncLock
            End Get
        End Property

        Public Sub DealCreated(ByVal xml As String)
            Dim items As List(Of PTTransListingItem)
            Try
                Using reader As New StringReader(xml)
                    ' A root that is not a PTXmlTransListingItem makes the cast throw; like a
                    ' parse error, it is logged, and the deal is dropped.
                    items = CType(mSerializer.Deserialize(reader), PTXmlTransListingItem).queryresults
                End Using
            Catch ex As Exception
                Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, "PTTransactionListing.DealCreated")
                Return
            End Try
            SyncLock mList
                ' Deals that arrive while the flow is stopped are neither kept nor announced.
                If Not mFlowing Then Return
                mList.AddRange(items)
            End SyncLock
            ' Raised after the lock is released, so slow handlers do not block other threads that
            ' use the listing.
            RaiseEvent OnUpdate(items)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            StopDealFlow()
        End Sub
    End Class
End Namespace
