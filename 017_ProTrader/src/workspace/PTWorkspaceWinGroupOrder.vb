' Adds the group order form's grid position and account panel visibility to the order workspace
' record. SetFrom reads these from a live form and CopyToCore writes them back, each after the
' base class has handled the shared order state.
Imports ProTrader.Forms

Namespace workspace
    Public Class PTWorkspaceWinGroupOrder
        Inherits PTWorkspaceWinOrder

        Public gridLeft As Integer
        Public gridTop As Integer

        ''' <summary>
        ''' Whether the account panel is shown, copied to and from PanelAccount.Visible.
        ''' </summary>
        Public acctPanelVisible As Boolean

        Protected Overrides Sub CopyToCore(ByVal target As System.Windows.Forms.Form)
            MyBase.CopyToCore(target)

            With DirectCast(target, PTFormGroupOrder)
                ' PtGridDE is cast to Control to reach Left and Top; the cast throws if the grid
                ' is not a Control.
                DirectCast(.PtGridDE, System.Windows.Forms.Control).Left = gridLeft
                DirectCast(.PtGridDE, System.Windows.Forms.Control).Top = gridTop
                .PanelAccount.Visible = acctPanelVisible
            End With
        End Sub

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)

            With DirectCast(source, PTFormGroupOrder)
                gridLeft = DirectCast(.PtGridDE, System.Windows.Forms.Control).Left
                gridTop = DirectCast(.PtGridDE, System.Windows.Forms.Control).Top
                acctPanelVisible = .PanelAccount.Visible
            End With
        End Sub

        Public Overrides Function IsEqual(ByRef source As System.Windows.Forms.Form) As Boolean
            If Not MyBase.IsEqual(source) Then Return False

            With DirectCast(source, PTFormGroupOrder)

            End With

            Return True
        End Function
    End Class
End Namespace
