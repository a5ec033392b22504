' Workspace record for an FX tools form: it keeps a symbol and a tool type, builds a new form from
' them, and reads both back from a live form. It reports the window as enabled only when the
' application's ShowTool allows the stored tool type.
Imports ProTrader.Forms

Namespace workspace
    Public Class PTWorkspaceWinFXTools
        Inherits PTWorkspaceWindow

        Public symbol As String = String.Empty
        Public fxToolType As PTFormFXTools.FXToolTypes = Forms.PTFormFXTools.FXToolTypes.OptionCalculator

        Public Overrides ReadOnly Property IsWindowEnabled As Boolean
            Get
                Return Main.Main.ptApplication.ShowTool(fxToolType)
            End Get
        End Property

        Protected Overrides Function CreateFormCore() As Form
            Return New PTFormFXTools(True, True, fxToolType, symbol)
        End Function

        Public Overrides Sub SetFrom(ByRef source As System.Windows.Forms.Form)
            MyBase.SetFrom(source)

            With DirectCast(source, PTFormFXTools)
                symbol = .Symbol
                fxToolType = .FXToolType
            End With
        End Sub

    End Class

End Namespace
