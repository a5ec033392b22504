' Implements the dispose pattern for the company settings collection. The public Dispose calls the
' protected overload with disposing True, which disposes each non-null settings entry, empties and
' drops the collection, and drops the company prices reference; a flag makes later calls do
' nothing.
Imports FxBPricesInterfaces

Namespace FxBPrices
Partial Public Class CCompanySettingsCollection
    Implements System.IDisposable  'Collection of CPricesSettings

#Region "Variable Declarations"
    Private disposed As Boolean = False

#End Region

#Region "Procedures"

    '-------------------------------------------------------------------------------------
    'Disposes of any resources
    '-------------------------------------------------------------------------------------
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            ' Only a True call disposes the entries; with False the references below are still
            ' dropped.
            If disposing Then

                'Dispose several managed resources calling their Dispose Methods
                If m_CompanySettingsCollection IsNot Nothing Then
                    For Each cs As ICompanySettings In m_CompanySettingsCollection.Values
                        If cs IsNot Nothing Then cs.Dispose()
                        cs = Nothing
                    Next
                    ' Clearing after the loop, not inside it, avoids changing the collection while
                    ' it is being enumerated.
                    m_CompanySettingsCollection.Clear()
                End If
            End If

            m_CompanySettingsCollection = Nothing
            m_ICompanyPrices = Nothing

        End If
        Me.disposed = True
    End Sub

    '-------------------------------------------------------------------------------------
    'Disposes of any resources
    '-------------------------------------------------------------------------------------
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Finalization is suppressed because cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
End Namespace
