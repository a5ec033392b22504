' Adds two panel fields to the order form, declared WithEvents so Handles clauses can bind their
' events.
Namespace Forms


    Partial Public Class PTFormOrder
        Inherits ProTrader.Forms.PTFormPrices
        Implements ProTrader.Base.IOrderForm

#Region "Variables"


#End Region

#Region "Components"


        Protected Friend WithEvents PanelParam As System.Windows.Forms.Panel
        Protected Friend WithEvents PanelAccount As Windows.Forms.Panel
#End Region


    End Class


End Namespace
