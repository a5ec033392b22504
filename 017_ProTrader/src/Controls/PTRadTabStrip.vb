' Tab strip that raises the persistence Changed event after base handling whenever a tab is
' selected or a child control is added or removed, and sets its theme each time it loads.
Imports Telerik.WinControls.UI
Imports System.Drawing
Imports EvtaTro.Tools.Common.UI.DevEx

Namespace Controls

Public Class PTRadTabStrip
    Inherits Telerik.WinControls.UI.RadTabStrip
    Implements Models.Workspace.IPersistence

    Public Event Changed(ByVal obj As Object, ByVal e As System.EventArgs) Implements Models.Workspace.IPersistence.Changed

    Protected Overrides Sub OnLoad(ByVal desiredSize As System.Drawing.Size)
        MyBase.OnLoad(desiredSize)

        ' The theme is set after the base load, so it replaces whatever theme the base applied
        ' during loading.
        Me.ThemeClassName = "Telerik.WinControls.UI.RadTabStrip"
        Me.ThemeName = "Tab Silver"

    End Sub

    Protected Overrides Sub OnTabSelected(ByVal args As Telerik.WinControls.UI.TabEventArgs)
        MyBase.OnTabSelected(args)
        RaiseEvent Changed(Me, New EventArgs)
    End Sub

    Protected Overrides Sub OnControlAdded(ByVal e As System.Windows.Forms.ControlEventArgs)
        MyBase.OnControlAdded(e)
        RaiseEvent Changed(Me, New EventArgs)
    End Sub

    Protected Overrides Sub OnControlRemoved(ByVal e As System.Windows.Forms.ControlEventArgs)
        MyBase.OnControlRemoved(e)
        RaiseEvent Changed(Me, New EventArgs)
    End Sub
End Class
End Namespace
