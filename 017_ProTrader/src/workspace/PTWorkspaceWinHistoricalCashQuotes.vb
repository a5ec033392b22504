' Saves and restores the historical cash quote form's grid layout through one PTXmlGrid. SetFrom
' creates that object on first capture and saves the live grid into it. CopyToCore loads it into
' the form only when something was captured, and IsEqual counts a missing stored grid as a
' difference.
Imports ProTrader.Forms

Namespace workspace
    Public Class PTWorkspaceWinHistoricalCashQuotes
        Inherits PTWorkspaceWindow

        Public xmlGrid As PTXmlGrid

        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)

            ' Before any capture the form keeps whatever grid layout it was built with.
            If Not xmlGrid Is Nothing Then
                With DirectCast(target, PTFormHistoricalCashQuote)
                    .PTQuoteGridView.Load(xmlGrid)
                End With
            End If
        End Sub

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)

            ' Later captures reuse the existing object and save into it again.
            If xmlGrid Is Nothing Then
                xmlGrid = New PTXmlGrid
            End If

            With DirectCast(source, PTFormHistoricalCashQuote)
                .PTQuoteGridView.Save(xmlGrid)
            End With
        End Sub

        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            If Not MyBase.IsEqual(source) Then Return False

            With DirectCast(source, PTFormHistoricalCashQuote)
                ' Captures the live grid into a fresh object and compares it with the stored one,
                ' so the result depends on PTXmlGrid.IsEqual.
                Dim gd As New PTXmlGrid
                .PTQuoteGridView.Save(gd)
                If xmlGrid Is Nothing OrElse Not xmlGrid.IsEqual(gd) Then Return False

            End With

            Return True
        End Function

    End Class
End Namespace
