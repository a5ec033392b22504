' Computes and exports an account's liquidity and margin figures, and declares the storage and key
' types the account code uses. AccountLiquidityInfo is built from an AccountBalanceInfo. It starts
' from end balance plus liquidity adjustment, adds the day cash P/L of filled spot positions and
' the value of filled option positions, rounds the totals, and derives a margin percent,
' utilization and deficit flags from credit line and initial margin. ExportXMLNode takes that
' snapshot from GetCurrentLiquidityInfo, re-checks the deficit through the default property, and
' writes a LIQUIDITYINFO element with ratio, margin call code and collateral items.
' COpenPositionsContainer starts with empty lookup collections, CAccountProductKey gives value
' equality for keying margins by account and product, and the XML query result classes start with
' empty row lists.
Option Strict Off
Option Explicit On

Imports BridgeTraderInterfaces
Imports FxBPrices
Imports System.Math
Imports System.Linq
Imports System.ComponentModel
Imports ElsymLogger

Partial Public Class CBTAccount
    Implements IBTAccount

    Partial Private Class COpenPositionsContainer
        Private m_bridgeTrader As IBridgeTrader      'parent BridgeTrader object. It holds a reference to 
        ' master positions and instruments
        Private m_positionsByOrderNumber As Dictionary(Of Long, IBTPosition)       ' Keyed on IBTPosition.ID
        'for accounts
        'note: the spot positions (IBTPosition where isSpot) hold the real time to maturity of these trades. This enables using the same datastructures when storing spot
        ' trades, particularly in VBNetDB where maturity is an acceptable key. When referencing IBTOpenPosition it is important to convert spots to the related IBTOpenPosion. 
        ' This is currently done in GetOpenPositions
        Private m_importedPositions As List(Of IBTPosition)
        Private m_allPositions As List(Of IBTPosition)                         ' IBTPosition contains IBTOpenPosition plus IBTSpotPosition
        Private m_groupPositionsByGroupOrderNumber As Dictionary(Of Long, IBTOpenPosition)        ' contains only IBTOpenPosition and keyed on IBTPosition.ID
        Private m_groupPositions As List(Of IBTOpenPosition)                       'contains only IBTOpenPosition
        Private m_positionsByAccount As Dictionary(Of String, List(Of IBTPosition))   ' Dictionary of position collections keyed on ISOCode and Maturity string (maturity "~~"
        Private m_positionsByProduct As Dictionary(Of String, List(Of IBTPosition))   ' Dictionary of position collections keyed on ISOCode and ID string
        Private m_instrumentCounts As Dictionary(Of String, Integer)
        Private m_spotInstrumentCounts As Dictionary(Of String, Integer)
        Private m_optionInstrumentCounts As Dictionary(Of String, Integer)
        Private m_balanceTotalsByAccount As Dictionary(Of String, BalanceTotals)
        Private m_demoAccountNumbers As HashSet(Of String)
        Private m_accountNumbers As HashSet(Of String)
        Private m_productMargins As Dictionary(Of CAccountProductKey, Double)
        Private m_balanceInfoByAccount As Dictionary(Of String, IBTAccountBalanceInfo)      'dictionary of balance info keyed on ID (ISOCode)
        Private m_currency As String 'id of the account a pertains to, used for debugging purposes
        ''' <summary>
        ''' ReadOnly keeps this reference fixed for the container's lifetime, which makes it usable
        ''' as a stable SyncLock target.
        ''' </summary>
        Public ReadOnly LockObject As New Object
        ''' <summary>
        ''' Creates every collection empty so lookups and adds work at once; m_currency is not set
        ''' here.
        ''' </summary>
        Public Sub New(ByRef objBridgeTrader As IBridgeTrader)
            m_bridgeTrader = objBridgeTrader
            m_positionsByOrderNumber = New Dictionary(Of Long, IBTPosition)
            m_importedPositions = New List(Of IBTPosition)
            m_allPositions = New List(Of IBTPosition)
            m_groupPositionsByGroupOrderNumber = New Dictionary(Of Long, IBTOpenPosition)
            m_groupPositions = New List(Of IBTOpenPosition)
            m_positionsByAccount = New Dictionary(Of String, List(Of IBTPosition))
            m_positionsByProduct = New Dictionary(Of String, List(Of IBTPosition))
            m_instrumentCounts = New Dictionary(Of String, Integer)
            m_spotInstrumentCounts = New Dictionary(Of String, Integer)
            m_optionInstrumentCounts = New Dictionary(Of String, Integer)
            m_balanceTotalsByAccount = New Dictionary(Of String, BalanceTotals)
            m_demoAccountNumbers = New HashSet(Of String)
            m_accountNumbers = New HashSet(Of String)
            'dictionary holding required margin percentages by position side. This value is calculated when accounts are marked and required margin percentages are received from the counterparty
            ' The combination of ISOCode and Position Side are used for the keys of the dictionary
            m_productMargins = New Dictionary(Of CAccountProductKey, Double)

            m_balanceInfoByAccount = New Dictionary(Of String, IBTAccountBalanceInfo)
        End Sub

    End Class

    'keyed on position side and ISOCode, this class holds the required margin percentage
    Private Class CAccountProductKey
        Implements IEquatable(Of CAccountProductKey)
        ''' <summary>
        ''' Both parts are fixed at construction, so a key's hash cannot change while it sits in
        ''' m_productMargins.
        ''' </summary>
        Public ReadOnly AccountNumber As String
        Public ReadOnly Product As String
        Public Sub New(ByVal key1 As String, ByVal key2 As String)
            AccountNumber = key1
            Product = key2
        End Sub

        ''' <summary>
        ''' Objects of any other type become Nothing through TryCast, so the typed overload reports
        ''' them unequal.
        ''' </summary>
        Public Overrides Function Equals(ByVal other As Object) As Boolean
            Return Equals(TryCast(other, CAccountProductKey))
        End Function
        Public Overloads Function Equals(other As CAccountProductKey) As Boolean Implements IEquatable(Of CAccountProductKey).Equals

            If other Is Nothing Then
                Return False
            End If

            If Object.ReferenceEquals(Me, other) Then
                Return True
            End If

            ' Value equality on the same two strings that GetHashCode combines, so equal keys land
            ' in the same dictionary bucket.
            Return Me.AccountNumber = other.AccountNumber AndAlso
Me.Product = other.Product
        End Function
        Public Overrides Function GetHashCode() As Integer
            ' Combines both string hashes with the 17/23 multiply-add pattern in a Long, so the
            ' two steps cannot overflow. A Nothing field throws on GetHashCode; the exception is
            ' swallowed and the hash keeps whatever was accumulated before it.
            Dim hash As Long = 17
            Try
                hash = hash * 23 + Me.AccountNumber.GetHashCode()
                hash = hash * 23 + Me.Product.GetHashCode()
            Catch ex As Exception

            End Try
            ' The Long is narrowed through LongToIntegerNoOverflow instead of CInt, which would
            ' throw once the value exceeds Integer range.
            Return LongToIntegerNoOverflow(hash)
        End Function

    End Class

    Partial Private Class AccountBalanceInfo
        Implements IBTAccountBalanceInfo


        Private Function ExportXMLNode(ByVal xmlDoc As System.Xml.XmlDocument) As System.Xml.XmlNode Implements IBTAccountBalanceInfo.ExportXMLNode
            Dim dblInitialMargin As Double = InitialMargin
            Dim adjustedInitialMargin As Double
            Dim dblCreditLine As Double
            Dim dblEndBalance As Double
            Dim PositionNode As System.Xml.XmlNode
            Dim dblMarginRatio As Double
            Dim objLiquidityInfo As IAccountLiquidityInfo

            ' The exported INITMARGIN is reduced by MarginAdjustment, while ORIGINITMARGIN and the
            ' margin ratio keep the unadjusted figure.
            adjustedInitialMargin = dblInitialMargin - MarginAdjustment
            dblCreditLine = CreditLine      ' base implied credit line at time instantiated. dblCreditLine = Max(0, sum of required margin percentage) * initial margin. Note: required margin based on credit exposure as calculated by counterparty. If 0 then account is credit insured.
            dblEndBalance = EndBalance

            Dim nMarginCallRatio As Int32
            Dim blnOverMinMargin As Boolean
            Dim dblInitialLiquidity As Double

            objLiquidityInfo = GetCurrentLiquidityInfo()
            nMarginCallRatio = 1
            blnOverMinMargin = False
            ' Invokes the default IsInMarginDeficit property against the snapshot's own
            ' NetLiquidity. The flag is set only when that check reports a deficit and
            ' MarginAdjustment is positive, so the adjusted margin is lower than the original.
            If DirectCast(objLiquidityInfo, AccountLiquidityInfo)(dblCreditLine, dblInitialMargin) AndAlso (dblInitialMargin > adjustedInitialMargin) Then
                blnOverMinMargin = True
            End If

            If blnOverMinMargin Then
                nMarginCallRatio = 16
            ElseIf ((dblCreditLine >= 0) AndAlso (dblEndBalance + dblCreditLine < 0)) Then
                nMarginCallRatio = 15
            End If

            PositionNode = modBridgeTraderHelper.XMLCreateNodeElement(xmlDoc, "LIQUIDITYINFO")
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, PositionNode, "ACC", AccountNumber)
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, PositionNode, "INITMARGIN", adjustedInitialMargin)
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, PositionNode, "ORIGINITMARGIN", dblInitialMargin)
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, PositionNode, "CREDITLINE", dblCreditLine)
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, PositionNode, "BALANCE", dblEndBalance)
            ' A negative credit line adds nothing. With NetLiquidity 5000, a credit line of 1000
            ' gives 6000, while a credit line of -200 leaves it at 5000.
            dblInitialLiquidity = objLiquidityInfo.NetLiquidity + Max(dblCreditLine, 0.0R)
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, PositionNode, "INITIALLIQUIDITY", dblInitialLiquidity)
            ' Prevents division by zero and keeps NaN out of the attribute; both cases export
            ' 0.00.
            If (dblInitialMargin = 0) OrElse Double.IsNaN(dblInitialLiquidity) Then
                dblMarginRatio = 0.0R
            Else
                dblMarginRatio = dblInitialLiquidity / dblInitialMargin
            End If
            ' The ratio is exported as a percentage with two decimals, so 6000 / 4000 = 1.5 is
            ' written as 150.00.
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, PositionNode, "MARGINRATIO", String.Format("{0:0.00}", dblMarginRatio * 100.0R))
            modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, PositionNode, "MARGINCALL", nMarginCallRatio)

            ' Each collateral key is resolved through the bridge trader's Item lookup, so the
            ' exported ID comes from that object rather than from the dictionary key itself.
            If m_collateral.Count > 0 Then
                For Each kvp As KeyValuePair(Of String, Double) In m_collateral
                    Dim subNode As System.Xml.XmlNode = modBridgeTraderHelper.XMLCreateNodeElement(xmlDoc, "ITEM")
                    modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, subNode, "ID", DirectCast(m_bridgeTrader, CBridgeTrader).Item(kvp.Key).ID)
                    modBridgeTraderHelper.XMLCreateAttribute(xmlDoc, subNode, "VALUE", kvp.Value)
                    PositionNode.AppendChild(subNode)
                Next
            End If
            Return PositionNode

        End Function

        ''' <summary>
        ''' An immutable snapshot: every figure is computed once in the constructor, and the
        ''' properties only return stored fields.
        ''' </summary>
        Private Class AccountLiquidityInfo
            Implements IAccountLiquidityInfo

            ''' <summary>
            ''' Sentinel meaning no margin percent applies. It is far above any threshold, so
            ''' IsBelowMinMargin never flags it and the utilization branch treats it as not
            ''' applicable.
            ''' </summary>
            Private Const NotApplicableMarginPercent As Double = 9999999999
            Private m_dblDayCashPnL As Double = 0
            Private m_dblOptionValue As Double = 0
            Private m_dblNetLiquidity As Double = 0
            Private m_blnMarginPercentApplicable As Boolean = False
            Private m_dblMarginPercent As Double = NotApplicableMarginPercent
            Private m_dblMarginUtilizationPercent As Double = 0
            Private m_blnInMarginDeficit As Boolean = False
            Private m_blnInMaintMarginDeficit As Boolean = False

            Public Sub New(ByVal objBalanceInfo As IBTAccountBalanceInfo)
                Dim objBalance As AccountBalanceInfo = DirectCast(objBalanceInfo, AccountBalanceInfo)
                Dim dblDayCashPnL As Double = 0                'day P/L
                Dim dblOptionValue As Double = 0               'current MTM option value
                Dim dblNetLiquidity As Double = objBalanceInfo.EndBalance + objBalanceInfo.LiquidityAdjustment 'End balance + swaps + f/x options values + liquidity adjustment.
                ' Each flag stops further attempts in its category after the first failure, so one
                ' failing position marks the figure NaN instead of leaving a partial sum.
                Dim dblDayCashPnLSet As Boolean = True
                Dim dbOptionValue As Boolean = True
                Dim nRoundSubscript As Integer

                ' Only filled positions count. Option Strict Off lets each IBTPosition be
                ' converted to IBTOpenPosition implicitly.
                For Each objPosition As IBTOpenPosition In (From objPosition2 As IBTPosition In objBalance.m_positions Where objPosition2.isFilled)
                    Dim dblValue As Double
                    If objPosition.isSpot Then
                        If dblDayCashPnLSet Then
                            Try
                                dblValue = objPosition.DayCashPnL
                                dblDayCashPnL += dblValue
                                dblNetLiquidity += dblValue
                            Catch excep As Exception
                                DirectCast(objBalance.m_bridgeTrader, CBridgeTrader).LogException("Error calculating the day cash P/L", excep, LogLevel.Critical)
                                dblDayCashPnLSet = False
                                ' Writing NaN straight into the fields makes the checks after the
                                ' loop skip rounding, so the NaN stays visible to callers.
                                m_dblDayCashPnL = Double.NaN
                                m_dblNetLiquidity = Double.NaN
                            End Try
                        End If
                    ElseIf objPosition.isOption AndAlso dbOptionValue Then
                        Try
                            dblValue = objPosition.Value
                            dblOptionValue += dblValue
                            dblNetLiquidity += dblValue
                        Catch excep As Exception
                            DirectCast(objBalance.m_bridgeTrader, CBridgeTrader).LogException("Error calculating the option value", excep, LogLevel.Critical)
                            dbOptionValue = False
                            m_dblOptionValue = Double.NaN
                            m_dblNetLiquidity = Double.NaN
                        End Try
                    End If
                Next

                ' Rounds to the account's m_decimals. The properties read here still hold 0 unless
                ' a failure set NaN, so these checks only detect failures.
                nRoundSubscript = objBalance.m_decimals
                If Not Double.IsNaN(DayCashPNL) Then m_dblDayCashPnL = modBridgeTraderHelper.Round(dblDayCashPnL, nRoundSubscript)
                If Not Double.IsNaN(OptionValue) Then m_dblOptionValue = modBridgeTraderHelper.Round(dblOptionValue, nRoundSubscript)
                ' A NaN net liquidity skips all margin figures, leaving MarginPercent at the
                ' sentinel, utilization at 0 and both deficit flags False.
                If Not Double.IsNaN(NetLiquidity) Then
                    m_dblNetLiquidity = modBridgeTraderHelper.Round(dblNetLiquidity, nRoundSubscript)

                    Dim dblInitialMargin As Double = objBalanceInfo.InitialMargin
                    Dim dblCreditLine As Double = objBalanceInfo.CreditLine

                    If IsMarginPercentApplicable(dblCreditLine, dblInitialMargin) Then
                        m_blnMarginPercentApplicable = True
                        m_dblMarginPercent = CalculateMarginPercent(dblCreditLine, dblInitialMargin)
                    End If

                    ' Utilization is the reciprocal, so 1.5 gives about 0.667. A percent of
                    ' exactly 0 leaves utilization at 0 and avoids dividing by zero.
                    If MarginPercent < NotApplicableMarginPercent Then
                        If (MarginPercent = 0) Then
                        Else
                            m_dblMarginUtilizationPercent = 1 / MarginPercent     'Margin utilization as defined by Interactive Brokers
                        End If
                    Else
                        ' Assigning Nothing to a Double stores 0.
                        m_dblMarginUtilizationPercent = Nothing
                    End If

                    ' The default threshold of 100 becomes 1.0, so a ratio of 1.5 is not in
                    ' deficit while 0.9 is.
                    If IsBelowMinMargin(MarginPercent) Then
                        m_blnInMarginDeficit = True
                    End If

                    ' The maintenance threshold comes from the account; with 50 the cutoff becomes
                    ' 0.5.
                    If IsBelowMinMargin(MarginPercent, objBalance.m_marginPercentMaintenance) Then
                        m_blnInMaintMarginDeficit = True
                    End If

                End If
            End Sub

            Private Shared Function IsMarginPercentApplicable(ByVal dblCreditLine As Double, ByVal dblInitialMargin As Double) As Boolean
                ' Requires a non-negative credit line and a positive initial margin. The second
                ' condition also rules out division by zero in CalculateMarginPercent.
                Return ((dblCreditLine >= 0) And (dblInitialMargin > 0))
            End Function


            Private ReadOnly Property DayCashPNL() As Double Implements IAccountLiquidityInfo.DayCashPNL
                Get
                    Return m_dblDayCashPnL
                End Get
            End Property

            Private ReadOnly Property OptionValue() As Double Implements IAccountLiquidityInfo.OptionValue
                Get
                    Return m_dblOptionValue
                End Get
            End Property

            Private ReadOnly Property NetLiquidity() As Double Implements IAccountLiquidityInfo.NetLiquidity
                Get
                    Return m_dblNetLiquidity
                End Get
            End Property

            Private ReadOnly Property MarginPercentApplicable() As Boolean Implements IAccountLiquidityInfo.MarginPercentApplicable
                Get
                    Return m_blnMarginPercentApplicable
                End Get
            End Property

            Private ReadOnly Property MarginPercent() As Double Implements IAccountLiquidityInfo.MarginPercent
                Get
                    Return m_dblMarginPercent
                End Get
            End Property

            Private ReadOnly Property MarginUtilizationPercent() As Double Implements IAccountLiquidityInfo.MarginUtilizationPercent
                Get
                    Return m_dblMarginUtilizationPercent
                End Get
            End Property

            Private ReadOnly Property InMarginDeficit() As Boolean Implements IAccountLiquidityInfo.InMarginDeficit
                Get
                    Return m_blnInMarginDeficit
                End Get
            End Property

            Private ReadOnly Property InMaintMarginDeficit() As Boolean Implements IAccountLiquidityInfo.InMaintMarginDeficit
                Get
                    Return m_blnInMaintMarginDeficit
                End Get
            End Property
            ''' <summary>
            ''' Runs the deficit check for caller-supplied credit line and initial margin against
            ''' this snapshot's NetLiquidity, without changing stored fields. It returns False for
            ''' NaN liquidity and for an inapplicable margin, because the sentinel is never below
            ''' the threshold.
            ''' </summary>
            Default Public ReadOnly Property IsInMarginDeficit(ByVal dblCreditLine As Double, ByVal dblInitialMargin As Double) As Boolean
                Get
                    Dim dblMarginPercent As Double
                    Dim untilizationPercent As Boolean

                    If Not Double.IsNaN(NetLiquidity) Then
                        If IsMarginPercentApplicable(dblCreditLine, dblInitialMargin) Then
                            dblMarginPercent = CalculateMarginPercent(dblCreditLine, dblInitialMargin)
                        Else
                            dblMarginPercent = NotApplicableMarginPercent
                        End If


                        untilizationPercent = IsBelowMinMargin(dblMarginPercent)
                    Else
                        untilizationPercent = False
                    End If

                    Return untilizationPercent
                End Get
            End Property

            ''' <summary>
            ''' The result is a plain ratio, not scaled by 100. Callers must pass a positive initial
            ''' margin, which IsMarginPercentApplicable checks first.
            ''' </summary>
            Private Function CalculateMarginPercent(ByVal dblCreditLine As Double, ByVal dblInitialMargin As Double) As Double
                Return (NetLiquidity + dblCreditLine) / dblInitialMargin
            End Function

            ''' <summary>
            ''' The threshold is given in percent and divided by 100 so it can be compared with the
            ''' unscaled ratio.
            ''' </summary>
            Private Shared Function IsBelowMinMargin(ByVal dblMarginPercent As Double, Optional ByVal minMarginPercent As Double = 100.0R) As Boolean
                Return dblMarginPercent < minMarginPercent / 100.0R
            End Function
        End Class

    End Class

    <System.Xml.Serialization.XmlRoot("queryresults")>
    Partial Public Class XmlPositions
        ''' <summary>
        ''' Rows starts as an empty list so rows can be appended without a null check.
        ''' </summary>
        Public Sub New()
            Rows = New List(Of CBTPosition)
        End Sub
    End Class

    <System.Xml.Serialization.XmlRoot("queryresults")>
    Partial Public Class XmlOpenPositions
        ''' <summary>
        ''' Rows starts as an empty list, the same as in XmlPositions, but holds open positions.
        ''' </summary>
        Public Sub New()
            Rows = New List(Of CBTOpenPosition)
        End Sub
    End Class

End Class
