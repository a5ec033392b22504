Namespace workspace
''' <summary>
''' ByRef parameters let an implementation replace the caller's reference as well as change the
''' object.
''' </summary>
Public Interface IPTWorkspaceItem(Of T)
    ''' <summary>
    ''' Copy the data to another object (clone)
    ''' </summary>
    Sub CopyTo(ByRef target As T)

    ''' <summary>
    ''' Copy the data from another object
    ''' </summary>
    Sub SetFrom(ByRef source As T)

    ''' <summary>
    ''' Test if both have the same value
    ''' </summary>
    Function IsEqual(ByRef toObj As T) As Boolean
End Interface
End Namespace
