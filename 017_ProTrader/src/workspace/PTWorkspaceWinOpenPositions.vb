' Saves and restores the open positions form's grid layout and account manager state through a
' PTXmlGrid and a PTXmlAccount. SetFrom creates both objects on first capture and saves into them,
' and CopyToCore loads each one that exists. IsEqual captures the live form afresh and compares
' both.
Imports ProTrader.Forms

Namespace workspace
    Public Class PTWorkspaceWinOpenPositions
        Inherits PTWorkspaceWindow

        Public xmlGrid As PTXmlGrid
        Public xmlAccount As PTXmlAccount

        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)

            With DirectCast(target, PTFormOpenPositions)
                ' Each part is restored only when it was captured; the account manager is loaded
                ' before the grid.
                If Not xmlAccount Is Nothing Then
                    .AccountManager.Load(xmlAccount)
                End If

                If Not xmlGrid Is Nothing Then
                    .PTOpenPositionsGridView.Load(xmlGrid)
                End If
            End With
        End Sub

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)

            ' Both objects are made on first capture and reused afterwards.
            If xmlGrid Is Nothing Then xmlGrid = New PTXmlGrid
            If xmlAccount Is Nothing Then xmlAccount = New PTXmlAccount
            With DirectCast(source, PTFormOpenPositions)

                .PTOpenPositionsGridView.Save(xmlGrid)
                .AccountManager.Save(xmlAccount)

            End With
        End Sub

        ''' <summary>
        ''' Both the grid and the account must match; with no stored grid or account they differ.
        ''' </summary>
        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            If Not MyBase.IsEqual(source) Then Return False

            With DirectCast(source, PTFormOpenPositions)
                ' Fresh objects hold the live state, so the stored ones are left unchanged by the
                ' comparison.
                Dim gd As New PTXmlGrid
                .PTOpenPositionsGridView.Save(gd)
                If xmlGrid Is Nothing OrElse Not xmlGrid.IsEqual(gd) Then Return False

                Dim acct As New PTXmlAccount
                .AccountManager.Save(acct)
                If xmlAccount Is Nothing OrElse Not xmlAccount.IsEqual(acct) Then Return False
            End With

            Return True
        End Function

    End Class
End Namespace
