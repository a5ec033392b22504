Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Read-only balance view of one account: callers can read the figures, test whether a product
    ''' is included, get a liquidity snapshot or export the view as XML, but cannot change anything
    ''' through it.
    ''' </summary>
    Public Interface IBTAccountBalanceInfo
        ''' <summary>
        ''' The caller passes in the XmlDocument because a System.Xml node belongs to the document
        ''' that created it. The returned node can therefore be appended into that same document
        ''' without ImportNode.
        ''' </summary>
        Function ExportXMLNode(ByVal xmlDoc As System.Xml.XmlDocument) As System.Xml.XmlNode
        ReadOnly Property AccountNumber As String
        ReadOnly Property CashExcess As Double
        ReadOnly Property CreditLine As Double
        ReadOnly Property EndBalance As Double
        ReadOnly Property InitialMargin As Double
        Function ContainsProduct(Product As String) As Boolean
        Function GetCurrentLiquidityInfo() As IAccountLiquidityInfo
        ReadOnly Property Multiplier As Double
        ReadOnly Property BaseCurrency As String
        ReadOnly Property MarginAdjustment As Double
        ReadOnly Property BalanceAdjustment As Double
        ReadOnly Property LiquidityAdjustment As Double
    End Interface
End Namespace
