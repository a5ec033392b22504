' Extends the banded-grid view options with one serialized flag, AutoSynchronizeDetailsLayout,
' which defaults to False. PTGridDEViewInfo reads this flag to decide whether band and column
' widths follow the parent view.
Option Explicit On
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.Utils.Controls
Imports DevExpress.Utils.Serializing
Imports System.ComponentModel


Namespace Controls

  Public Class PTGridDEBandedGridOptionsView
    Inherits BandedGridOptionsView

    Public Sub New()
    End Sub

    Private autoSynchronizeDetailsLayout_Renamed As Boolean = False


    <DefaultValue(False), XtraSerializableProperty()> _
    Public Overridable Property AutoSynchronizeDetailsLayout() As Boolean
      Get
        Return autoSynchronizeDetailsLayout_Renamed
      End Get
      Set(ByVal value As Boolean)
        ' The change notification fires only on a real change, and it carries both the old and the
        ' new value.
        If AutoSynchronizeDetailsLayout <> value Then
          Dim oldValue As Boolean = AutoSynchronizeDetailsLayout
          autoSynchronizeDetailsLayout_Renamed = value
          OnChanged(New BaseOptionChangedEventArgs("AutoSynchronizeDetailsLayout", oldValue, AutoSynchronizeDetailsLayout))
        End If
      End Set
    End Property

    Public Overrides Sub Assign(ByVal options As BaseOptions)
      MyBase.Assign(options)
      Dim opt As PTGridDEBandedGridOptionsView = TryCast(options, PTGridDEBandedGridOptionsView)
      If opt IsNot Nothing Then
        ' The field is written directly, so Assign raises no change notification for this flag,
        ' and the flag is copied only when the source has this same options type.
        autoSynchronizeDetailsLayout_Renamed = opt.AutoSynchronizeDetailsLayout
      End If
    End Sub


  End Class

End Namespace
