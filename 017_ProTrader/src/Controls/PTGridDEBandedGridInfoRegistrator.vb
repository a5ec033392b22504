' Registers a banded-grid view type under the name "PTGridDEView", so the grid control can build
' the matching view, layout calculator and mouse handler for it. CreateView makes the view, and
' CreateViewInfo and CreateHandler each wrap that view in the PTGridDEViewInfo and PTGridDEHandler
' classes defined alongside.
Option Explicit On
Imports System
Imports DevExpress.XtraGrid.Views.Base.Handler
Imports DevExpress.XtraGrid.Views.Base.ViewInfo
Imports DevExpress.XtraGrid.Views.BandedGrid.Handler
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo

Namespace Controls

    Public Class PTGridDEBandedGridInfoRegistrator
        Inherits DevExpress.XtraGrid.Registrator.BandedGridInfoRegistrator

        Overrides ReadOnly Property ViewName() As String
            Get
                Return "PTGridDEView"
            End Get
        End Property

        Public Overrides Function CreateView(ByVal grid As DevExpress.XtraGrid.GridControl) As DevExpress.XtraGrid.Views.Base.BaseView
            Return New PTGridDEBandedGridViewBase(grid)
        End Function

        Public Overrides Function CreateViewInfo(ByVal view As DevExpress.XtraGrid.Views.Base.BaseView) As DevExpress.XtraGrid.Views.Base.ViewInfo.BaseViewInfo
            ' TryCast yields Nothing when the view is some other type, and that Nothing is passed
            ' on to the constructor unchanged; the same holds in CreateHandler.
            Return New PTGridDEViewInfo(TryCast(view, PTGridDEBandedGridViewBase))
        End Function

        Public Overrides Function CreateHandler(ByVal view As DevExpress.XtraGrid.Views.Base.BaseView) As DevExpress.XtraGrid.Views.Base.Handler.BaseViewHandler
            Return New PTGridDEHandler(TryCast(view, PTGridDEBandedGridViewBase))
        End Function

    End Class
End Namespace
