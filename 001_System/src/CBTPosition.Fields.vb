Imports System.Xml.Serialization
Imports BridgeTraderInterfaces

''' <summary>
''' The position report's raw columns, as the XmlSerializer reads them from each queryresults
''' row (element names are the field names); the typed properties of CBTPosition read these.
''' </summary>
Partial Public Class CBTPosition
    Public txn_type As String = ""
    Public trade_type As String = ""
    Public orderTypeStr As String = ""
    Public buyInd As String = ""
    Public putInd As String = ""
    Public openind As String = ""
    Public processedind As String = ""
    Public lp_filled As String = ""
    Public opening_value_raw As String = ""
    Public expireDateStr As String = ""
    Public alt_expireDateStr As String = ""
    Public orderDateStr As String = ""
    Public multiplierStr As String = ""
    Public maxAccountLastUpdatedStr As String = ""
    Public value_currency As String = ""
    Public product_margin As String = ""
    Public isDemoInt As Integer
    Public lmtPosType As String = ""
    Public lmtOrderNumber As String = ""
    Public lmtRequestedPrice As String = ""
    Public stopPosType As String = ""
    Public stpOrderNumber As String = ""
    Public stpRequestedPrice As String = ""
    Public grpLimitOrderNumber As String = ""
    Public grpStpOrderNumber As String = ""
    Public underlying_spot_price As Double
    Public TotalInitialMargin As Double
    Public CreditLine As Double
    Public EndBalance As Double
    Public OriginalOpenQuantity As Double = 1
    Public OpenFees As Double
    Public OpenAdjustments As Double
    Public CloseAdjustments As Double
    Private m_clientOrderID As String

    ''' <summary>
    ''' True for a position built from a new order or close (what-if), not read from a report.
    ''' </summary>
    <XmlIgnore()> Public NewOrder As Boolean

    ''' <summary>
    ''' For a closing position, the open position it closes.
    ''' </summary>
    <XmlIgnore()> Public PositionBeingClosed As IBTOpenPosition

    ''' <summary>
    ''' The order a what-if position was built from.
    ''' </summary>
    <XmlIgnore()> Public ReferenceOrder As IOrder
End Class

Partial Public Class CBTPosition
    ''' <summary>
    ''' The move from one price to another in this position's favour: up for a buy, down for a sell.
    ''' </summary>
    Friend Function GetPriceChange(ByVal fromPrice As Double, ByVal toPrice As Double) As Double
        Return If(isBuy, toPrice - fromPrice, fromPrice - toPrice)
    End Function
End Class
