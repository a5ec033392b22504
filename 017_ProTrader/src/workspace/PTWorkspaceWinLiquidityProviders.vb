' Saves and restores the liquidity provider form's grid layout through one PTXmlGrid. SetFrom
' creates that object on first capture and saves the live grid into it. CopyToCore loads it into
' the form only when something was captured, and IsEqual counts a missing stored grid as a
' difference.
Imports ProTrader.Forms

Namespace workspace
    Public Class PTWorkspaceWinLiquidityProviders
        Inherits PTWorkspaceWindow

        Public xmlGrid As PTXmlGrid

        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)

            With DirectCast(target, PTFormLiquidityProviders)
                ' With nothing captured yet, the form's grid is left as built.
                If Not xmlGrid Is Nothing Then
                    .PtGridView.Load(xmlGrid)
                End If
            End With
        End Sub

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)

            ' Later captures reuse this object rather than replacing it.
            If xmlGrid Is Nothing Then
                xmlGrid = New PTXmlGrid
            End If

            With DirectCast(source, PTFormLiquidityProviders)
                .PtGridView.Save(xmlGrid)
            End With
        End Sub

        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            If Not MyBase.IsEqual(source) Then Return False
            With DirectCast(source, PTFormLiquidityProviders)
                ' Captures the live grid into a fresh object, so the comparison rests on
                ' PTXmlGrid.IsEqual.
                Dim gd As New PTXmlGrid
                .PtGridView.Save(gd)
                If xmlGrid Is Nothing OrElse Not xmlGrid.IsEqual(gd) Then Return False
            End With

            Return True
        End Function

    End Class
End Namespace
