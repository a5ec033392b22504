' Loads account records from an XML stream into a hashtable keyed by person number, and hands that
' table out. Initialize clears the table under a lock on its SyncRoot, then scans every start
' element; each record element found is collected into a name-value dictionary. BuildAccountInfo
' turns that dictionary into an accountInfoStruct before storage. GetAccounts returns the same
' table instance, so callers see whatever a later Initialize writes into it.
Imports BridgeTraderInterfaces
Imports System.Xml

Public Class CAccountInfoList

#Region "Variables"

    ''' <summary>
    ''' Keys are Integer person numbers and values are accountInfoStruct; its SyncRoot is the lock
    ''' shared by both public paths.
    ''' </summary>
    Private m_AccountList As New Hashtable

#End Region

    ''' <summary>
    ''' Initializes account list from XML reader.
    ''' </summary>
    Friend Function Initialize(ByRef s As XmlReader) As Boolean
        ' Stays True even when the stream holds no records, leaving an empty table; only a Nothing
        ' reader yields False.
        Dim result As Boolean = True

        Dim data As Dictionary(Of String, String)
        Dim account As accountInfoStruct

        Dim li As New XmlDocument

        If s IsNot Nothing Then
            s.MoveToContent()

            SyncLock m_AccountList.SyncRoot
                ' Clearing happens before parsing, so an exception part-way leaves the table
                ' holding only the records read so far.
                m_AccountList.Clear()
                While s.Read()
                    Try
                        If s.IsStartElement Then

                            ' Elements with other names are skipped, but the outer Read still
                            ' descends into them, so nested records are found too.
                            If s.Name = ProtectedWithCyberLock.StringsRepository.GetString(3245568500UL) OrElse s.Name = ProtectedWithCyberLock.StringsRepository.GetString(3955539378UL) Then
                                data = New Dictionary(Of String, String)
                                ' One element form carries its fields as attributes; the other
                                ' carries them as child elements, read until the record's own
                                ' end element.
                                If s.Name = ProtectedWithCyberLock.StringsRepository.GetString(1117774248UL) Then
                                    While s.MoveToNextAttribute()
                                        data.Add(s.Name, s.Value)
                                    End While
                                Else
                                    ' Both values are captured first because an empty element has
                                    ' no end element, and reading on would swallow its following
                                    ' siblings.
                                    Dim recordDepth As Integer = s.Depth, recordIsEmpty As Boolean = s.IsEmptyElement
                                    While Not recordIsEmpty AndAlso s.Read() AndAlso s.Depth > recordDepth
                                        If s.IsStartElement Then
                                            ' A repeated child name makes Add throw, which the
                                            ' Catch below wraps and which ends the whole load.
                                            data.Add(s.Name, s.ReadString())
                                        End If
                                    End While
                                End If
                                account = BuildAccountInfo(data)
                                ' A record lacking a person number is stored under key 0, and a
                                ' later record with the same number replaces the earlier one.
                                m_AccountList(account.PersonNumber) = account
                            End If
                        End If
                    Catch ex As Exception
                        Throw New Exception(ProtectedWithCyberLock.StringsRepository.GetString(2681372088UL), ex)
                    End Try

                End While
            End SyncLock
        Else
            result = False
        End If

        Return result


    End Function

    ''' <summary>
    ''' Returns account information structure from dictionary of name-value pairs.
    ''' </summary>
    Private Shared Function BuildAccountInfo(ByVal s As Dictionary(Of String, String)) As accountInfoStruct
        ' Fields absent from the dictionary keep these defaults, such as a multiplier of 1 and a
        ' one-entry restricted list.
        Dim result As New accountInfoStruct

        result.PersonNumber = 0
        result.PersonLevel = 0
        result.OfficeNumber = 0
        result.GroupNumber = 0
        result.PersonType = 0
        result.Multiplier = 1
        result.IsDemoAccount = False
        result.IsErrorAccount = False
        result.RestrictedAccess = (New String() {ProtectedWithCyberLock.StringsRepository.GetString(3014622272UL)}).ToList()

        For Each de As KeyValuePair(Of String, String) In s

            ' Each field accepts either of two key names; unknown keys are ignored.
            Select Case de.Key
                Case ProtectedWithCyberLock.StringsRepository.GetString(1775097604UL), ProtectedWithCyberLock.StringsRepository.GetString(897609457UL)
                    ' A non-numeric value makes CInt throw, and that propagates to Initialize's
                    ' Catch; "12" gives 12.
                    result.PersonNumber = CInt(de.Value)
                Case ProtectedWithCyberLock.StringsRepository.GetString(1669627380UL), ProtectedWithCyberLock.StringsRepository.GetString(81272986UL)
                    result.PersonLevel = CInt(de.Value)
                Case ProtectedWithCyberLock.StringsRepository.GetString(3990121144UL), ProtectedWithCyberLock.StringsRepository.GetString(177861058UL)
                    ' CBool accepts "True" or "False" or a number, so "1" gives True.
                    result.IsDemoAccount = CBool(de.Value)
                Case ProtectedWithCyberLock.StringsRepository.GetString(1228698985UL), ProtectedWithCyberLock.StringsRepository.GetString(897494021UL)
                    result.IsErrorAccount = CBool(de.Value)
                Case ProtectedWithCyberLock.StringsRepository.GetString(3652571567UL), ProtectedWithCyberLock.StringsRepository.GetString(2928557449UL)
                    result.OfficeNumber = CInt(de.Value)
                Case ProtectedWithCyberLock.StringsRepository.GetString(2744984694UL), ProtectedWithCyberLock.StringsRepository.GetString(865266480UL)
                    result.GroupNumber = CInt(de.Value)
                Case ProtectedWithCyberLock.StringsRepository.GetString(1175500902UL), ProtectedWithCyberLock.StringsRepository.GetString(2228257036UL)
                    result.PersonType = CInt(de.Value)
                Case ProtectedWithCyberLock.StringsRepository.GetString(3044384428UL), ProtectedWithCyberLock.StringsRepository.GetString(2053681470UL)
                    result.Multiplier = CInt(de.Value)
                Case ProtectedWithCyberLock.StringsRepository.GetString(1566710930UL), ProtectedWithCyberLock.StringsRepository.GetString(2447642984UL)
                    ' The default list is replaced outright; "A,B" yields two entries, and an
                    ' empty value yields one empty entry.
                    result.RestrictedAccess = New List(Of String)
                    Try
                        result.RestrictedAccess.AddRange(de.Value.Split(","c))
                    Catch ex As Exception
                    End Try

            End Select
        Next

        Return result
    End Function


    Public Function GetAccounts() As Hashtable
        Dim result As Hashtable

        SyncLock m_AccountList.SyncRoot
            ' The lock covers only fetching the reference, so callers enumerating the table should
            ' lock its SyncRoot while Initialize may run.
            result = m_AccountList
        End SyncLock

        Return result
    End Function



End Class
