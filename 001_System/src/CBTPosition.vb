' Models one trade position or order as an IBTPosition. Most state is kept as database-style
' strings (indicators, dates, order numbers and prices), and typed properties parse those strings
' on read and format them on write. The status flags (open or close, spot, option or forward,
' pending, filled or cancelled) all come from numeric codes in those strings. The ImportOpenOrder
' overloads build new orders in memory and set NewOrder, which switches Cost, Fees and
' PositionValue from stored values to values computed from configuration read through BTL. Money
' results are rounded to the decimals of BaseCurrency, so BTL must be a CBridgeTrader before Cost,
' Fees or PnL are read.
Imports ElsymLogger
Imports BridgeTraderInterfaces
Imports FxBPrices
Imports fxBPricesRemote
Imports System.Xml.Serialization
Imports System.ComponentModel

<System.Serializable()> Partial Public Class CBTPosition
	Implements IBTPosition

	''' <summary>
	''' Defaults give an empty LP order ID, so Book reports BBook until one is set. NewOrder is
	''' False, so Cost and Fees return the stored values, and no commission override is active.
	''' </summary>
	Public Sub New()
		m_strLPname = ""
		m_strLPorderID = ""
		m_blnCommissionOverride = False
		NewOrder = False
	End Sub

	''' <summary>
	''' Link to the bridge trader. It is used for configuration lookups, currency decimals, symbol
	''' names and logging, so LagCost, CommissionPerUnit, CashRoundingLength and the logging
	''' branches all need it set. It is excluded from XML serialization.
	''' </summary>
	Private WithEvents m_btl As IBridgeTrader
	<XmlIgnore()>
	Public Property BTL As IBridgeTrader Implements IBTPosition.BTL
		Get
			Return m_btl
		End Get
		Set(value As IBridgeTrader)
			m_btl = value
		End Set
	End Property

	Private m_strAccountNumber As String
	Public Property AccountNumber() As String Implements IBTPosition.AccountNumber
		Get
			Return m_strAccountNumber
		End Get
		Set(ByVal Value As String)
			m_strAccountNumber = Value
		End Set
	End Property

	Public ReadOnly Property isDemo As Boolean Implements IBTPosition.isDemo
		Get
			If isDemoInt Then Return True Else Return False
		End Get
	End Property

	''' <summary>
	''' An empty or missing string yields the 1900-01-01 sentinel. Otherwise the string is parsed
	''' with ParseDbDate, and a FormatException is not caught here.
	''' </summary>
	<XmlIgnore()> Public ReadOnly Property MaxAccountLastUpdated As Date Implements IBTPosition.MaxAccountLastUpdated
		Get
			If String.IsNullOrEmpty(maxAccountLastUpdatedStr) Then
				Return New DateTime(1900, 1, 1)
			End If
			Return modBridgeTraderHelper.ParseDbDate(maxAccountLastUpdatedStr)
		End Get
	End Property

	Private m_dblContractSize As Double 'notional amount value of the underlying security in USD
	Public Property ContractSize() As Double Implements IBTPosition.ContractSize
		Get
			Return m_dblContractSize
		End Get
		Set(ByVal Value As Double)
			m_dblContractSize = Value
		End Set
	End Property

	Private m_dblCost As Double
	''' <summary>
	''' Cost 
	''' </summary>
	Public Property Cost() As Double Implements IBTPosition.Cost
		Get
			' Reads round CostRaw to the currency decimals. The setter stores an unrounded value
			' that is used only while NewOrder is False.
			Return modBridgeTraderHelper.Round(CostRaw, CashRoundingLength)
		End Get
		Set(ByVal Value As Double)
			m_dblCost = Value
		End Set
	End Property

	''' <summary>
	''' Cost before rounding
	''' </summary>
	Protected ReadOnly Property CostRaw() As Double
		Get
			Dim r As Double = 0
			' For new orders, cost is the signed position value minus unrounded fees. A bought
			' option with PositionValue -500 and FeesRaw 10 gives -510, and any value set through
			' Cost is ignored.
			If NewOrder Then
				r = PositionValue - FeesRaw
			Else
				r = m_dblCost
			End If
			Return r
		End Get
	End Property

	Private m_dblExchRate As Double
	''' <summary>
	''' Exchange Rate OPEN for : XXX/USD format
	''' </summary>
	Public Property OpenExchangeRate() As Double Implements IBTPosition.OpenExchangeRate
		Get
			Return m_dblExchRate
		End Get
		Set(ByVal Value As Double)
			m_dblExchRate = Value
		End Set
	End Property

	Private m_dblCloseExchRate As Double
	''' <summary>
	''' Exchange Rate Close for : XXX/USD format
	''' </summary>
	Public Property CloseExchangeRate() As Double Implements IBTPosition.CloseExchangeRate
		Get
			Return m_dblCloseExchRate
		End Get
		Set(ByVal Value As Double)
			m_dblCloseExchRate = Value
		End Set
	End Property

	''' <summary>
	''' Expiration date for the contract
	''' </summary>
	<XmlIgnore()> Public Property ExpirationDate() As DateTime Implements IBTPosition.ExpirationDate
		Get
			Try
				' An empty string returns the 1900-01-01 sentinel instead of attempting a parse.
				If String.IsNullOrEmpty(expireDateStr) Then
					Return New DateTime(1900, 1, 1)
				End If
				Return modBridgeTraderHelper.ParseDbDate(expireDateStr)
			Catch ex As FormatException
				' The log line is written only when a trader is attached, and it assumes the
				' CBridgeTrader implementation. The rethrow wraps the original exception so
				' callers still see the underlying parse error.
				If (m_btl Is Nothing) = False Then DirectCast(m_btl, CBridgeTrader).LogLine("Tried to convert the expiration date into a datetime", ex, MidebexLogger.LogLevel.Normal)
				' we have to throw the error to have all data:
				Throw New FormatException("Error trying to catch convert a date from the database",
											 ex)
			End Try
		End Get
		Set(ByVal Value As DateTime)
			' The date is stored as a database-formatted string. This is also how the import
			' methods copy expiry dates.
			expireDateStr = modBridgeTraderHelper.FormatDbDate(Value)
		End Set
	End Property

	''' <summary>
	''' Returns a per-unit lag charge, which FeesRaw multiplies by Quantity. Mode 1 charges the
	''' configured value only on opening orders, mode 2 charges it on every order, and any other
	''' mode (default 0) charges nothing.
	''' </summary>
	Private Function LagCost() As Double
		Dim fees As Double
		Dim lagCostInPoints As Integer
		Dim lagCostValue As Double

		lagCostInPoints = m_btl.RemotingClient.Configuration.GetConfigurationInt(1,
		Product, BTConstants.BLSConfigIdentifier + "LAGISPOINTS", BTConstants.BLSConfigIdentifier, 0)
		lagCostValue = m_btl.RemotingClient.Configuration.GetConfigurationDouble(AccountNumber, Product, BTConstants.BLSConfigIdentifier + "LagCost", BTConstants.BLSConfigIdentifier, 0)

		fees = 0
		Select Case lagCostInPoints
			Case 1
				If isOpen Then fees = lagCostValue
			Case 2
				fees = lagCostValue
		End Select

		Return fees
	End Function

	Private Function CommissionPerUnit() As Double
		Dim configGroup As String
		Dim commissionType As Integer
		Dim perLot As Double
		Dim rate As Double
		Dim minimum As Double
		Dim r As Double = 0

		' The configuration group depends on the instrument and the side. Anything that is not
		' spot is treated as an option here, including forwards and records that fail
		' isTransaction.
		If isSpot Then
			If isOpen Then
				configGroup = "SPOTOPEN"
			Else
				configGroup = "SPOTCLOSE"
			End If
		ElseIf isOpen Then
			If Not isBuy Then
				configGroup = "OPTIONOPENSELL"
			Else
				configGroup = "OPTIONOPENBUY"
			End If
		Else
			If isBuy Then
				configGroup = "OPTIONCLOSEBUY"
			Else
				configGroup = "OPTIONCLOSESELL"
			End If
		End If

		' COMMTYPE defaults to 1, a flat COMMLOT amount per unit. Type 2 is a rate on notional.
		' Any other type yields 0.
		commissionType = m_btl.RemotingClient.Configuration.GetConfigurationInt(AccountNumber, Product, "COMMTYPE", configGroup, 1)
		perLot = m_btl.RemotingClient.Configuration.GetConfigurationDouble(AccountNumber, Product, "COMMLOT", configGroup, 0)
		rate = m_btl.RemotingClient.Configuration.GetConfigurationDouble(AccountNumber, Product, "COMMRATE", configGroup, 0)
		minimum = m_btl.RemotingClient.Configuration.GetConfigurationDouble(AccountNumber, Product, "COMMMIN", configGroup, 0)

		If commissionType = 1 Then
			r = perLot
		ElseIf commissionType = 2 Then
			' Example: ContractSize 100000, Filled 1.1 and rate 0.00002 give 2.2. A COMMMIN of 5
			' raises this to 5, and an OpenExchangeRate of 1.25 makes it 6.25. The minimum is
			' applied before the exchange conversion.
			r = ContractSize * Filled * rate
			If r < minimum Then
				r = minimum
			End If
			r *= OpenExchangeRate
		End If

		Return r
	End Function

	''' <summary>
	''' Holds the commission per lot used when order is imported: an imported order's commission
	''' override goes here, and with the override flag set it is used instead of the configuration value
	''' </summary>
	Private m_dblCommissionPerQty As Double

	''' <summary>
	''' Stored fees, returned for orders that are not new.
	''' </summary>
	Private m_dblOrderFees As Double
	''' <summary>
	''' Serialized as "commission" and omitted when 0. Setting it alone has no effect on fees,
	''' because m_blnCommissionOverride must also be True, and only the import methods set that
	''' flag.
	''' </summary>
	<DefaultValue(0)>
	<XmlElement("commission")>
	Public Property ComissionPerQty() As Double
		Get
			Return m_dblCommissionPerQty
		End Get
		Set(value As Double)
			m_dblCommissionPerQty = value
		End Set
	End Property

	''' <summary>
	''' Fees for processing a trade.
	''' </summary>
	Public Property Fees() As Double Implements IBTPosition.Fees
		Get
			' Reads round FeesRaw to the currency decimals. The setter feeds only the
			' non-new-order path.
			Return modBridgeTraderHelper.Round(FeesRaw, CashRoundingLength)
		End Get
		Set(ByVal Value As Double)
			m_dblOrderFees = Value
		End Set
	End Property

	''' <summary>
	''' Fees for processing a trade, before rounding.
	''' </summary>
	Private ReadOnly Property FeesRaw() As Double
		Get
			Dim r As Double = 0
			' New orders compute fees as the per-unit commission plus lag, times Quantity. With an
			' override of 3, a lag of 0.5 and a quantity of 10, this gives 35.
			If Not NewOrder Then
				r = m_dblOrderFees
			ElseIf m_blnCommissionOverride Then
				r = (m_dblCommissionPerQty + LagCost()) * Quantity
			Else
				r = (CommissionPerUnit() + LagCost()) * Quantity
			End If
			Return r
		End Get
	End Property

	Private m_dblFilled As Double
	''' <summary>
	''' Filled amount of the underlying security that is bought or sold. 
	''' </summary>
	Public Property Filled() As Double Implements IBTPosition.Filled
		Get
			Return m_dblFilled
		End Get
		Set(ByVal Value As Double)
			m_dblFilled = Value
		End Set
	End Property

	''' <summary>
	''' Filled amount of the underlying security at the open. 
	''' </summary>
	Private m_dblOpenFilled As Double
	Public Property OpenFilled() As Double Implements IBTPosition.OpenFilled
		Get
			Return m_dblOpenFilled
		End Get
		Set(ByVal Value As Double)
			m_dblOpenFilled = Value
		End Set
	End Property

	Public Property GroupLimitOrderNumber() As Long Implements IBTPosition.GroupLimitOrderNumber
		Get
			' Round-trips through the string field via ParseLong. The same pattern is used by the
			' stop and limit order numbers.
			Return modBridgeTraderHelper.ParseLong(grpLimitOrderNumber)
		End Get
		Set(ByVal Value As Long)
			grpLimitOrderNumber = Value
		End Set
	End Property

	Private m_lngGroupOrderNumber As Long
	Public Property GroupOrderNumber() As Long Implements IBTPosition.GroupOrderNumber
		Get
			Return m_lngGroupOrderNumber
		End Get
		Set(ByVal Value As Long)
			m_lngGroupOrderNumber = Value
		End Set
	End Property

	Public Property GroupStopOrderNumber() As Long Implements IBTPosition.GroupStopOrderNumber
		Get
			Return modBridgeTraderHelper.ParseLong(grpStpOrderNumber)
		End Get
		Set(ByVal Value As Long)
			grpStpOrderNumber = Value
		End Set
	End Property

	''' <summary>
	''' Buying Indicator: "BUY" as value in Database
	''' </summary>
	Public ReadOnly Property isBuy() As Boolean Implements IBTPosition.isBuy
		Get
			' Compares case- and whitespace-insensitively. A buyInd of Nothing throws, and any
			' value other than BUY or SELL makes both isBuy and isSell False.
			Return buyInd.ToUpper.Trim = "BUY"
		End Get
	End Property

	Public ReadOnly Property isCall() As Boolean Implements IBTPosition.isCall
		Get
			' Matches the plain, American and European call variants, and only for options.
			Return (isOption AndAlso
			{"CALL", "CALLAMERICAN", "CALLEUROPEAN"}.Contains(putInd.ToUpper.Trim))
		End Get
	End Property

	''' <summary>
	''' is the position cancelled?
	''' </summary>
	Public ReadOnly Property isCancelled() As Boolean Implements IBTPosition.isCancelled
		Get
			' processedind codes: 0 is pending, 2 is filled and anything above 2 is cancelled. The
			' value 1 matches none of these, and a non-numeric value makes all three False.
			Return IsNumeric(processedind) AndAlso CLng(processedind) > 2
		End Get
	End Property

	''' <summary>
	''' True if the operation has been closed
	''' </summary>
	Public ReadOnly Property isClose() As Boolean Implements IBTPosition.isClose
		Get
			' openind code 2 means closing. Code 1, tested by isOpen, means opening. The imports
			' set these as "2" and "1".
			Return IsNumeric(openind) AndAlso CLng(openind) = 2
		End Get
	End Property

	Public ReadOnly Property isOpen() As Boolean Implements IBTPosition.isOpen
		Get
			Return IsNumeric(openind) AndAlso CLng(openind) = 1
		End Get
	End Property

	Public ReadOnly Property isOption() As Boolean Implements IBTPosition.isOption
		Get
			' txn_type code 1 means option and 2 means forward. Neither requires isTransaction,
			' while isSpot (code 0) does.
			Return IsNumeric(txn_type) AndAlso CLng(txn_type) = 1
		End Get
	End Property

	Public ReadOnly Property isForward As Boolean Implements IBTPosition.isForward
		Get
			Return IsNumeric(txn_type) AndAlso CLng(txn_type) = 2
		End Get
	End Property

	''' <summary>
	''' is the position FILLED?
	''' </summary>
	Public ReadOnly Property isFilled() As Boolean Implements IBTPosition.isFilled
		Get
			' A filled status only counts for real transactions, meaning either an order number or
			' a new order, plus a product.
			Return IsNumeric(processedind) AndAlso CLng(processedind) = 2 AndAlso isTransaction
		End Get
	End Property

	''' <summary>
	''' is the position pending?
	''' </summary>
	Public ReadOnly Property isPending() As Boolean Implements IBTPosition.isPending
		Get
			Return IsNumeric(processedind) AndAlso CLng(processedind) = 0 AndAlso isTransaction
		End Get
	End Property

	Public ReadOnly Property isPut() As Boolean Implements IBTPosition.isPut
		Get
			Return (isOption AndAlso
			{"PUT", "PUTAMERICAN", "PUTEUROPEAN"}.Contains(putInd.ToUpper.Trim))
		End Get
	End Property

	''' <summary>
	''' Selling Indicator: "SELL" as value in Database
	''' </summary>
	Public ReadOnly Property isSell() As Boolean Implements IBTPosition.isSell
		Get
			Return buyInd.ToUpper.Trim = "SELL"
		End Get
	End Property

	Public ReadOnly Property isSpot() As Boolean Implements IBTPosition.isSpot
		Get
			Return IsNumeric(txn_type) AndAlso CLng(txn_type) = 0 AndAlso isTransaction
		End Get
	End Property

	Protected ReadOnly Property isTransaction() As Boolean
		Get
			Dim r As Boolean = False
			Try
				' True when the record has an order number or was built by an import, and has a
				' non-blank product. Any exception is swallowed and reported as False.
				r = (OrderNumber <> 0 Or NewOrder) And Not modBridgeTraderHelper.IsNullOrWhiteSpace(Product)
			Catch ex As Exception

			End Try
			Return r
		End Get
	End Property

	Public Property LimitOrderNumber() As Long Implements IBTPosition.LimitOrderNumber
		Get
			Return modBridgeTraderHelper.ParseLong(lmtOrderNumber)
		End Get
		Set(ByVal Value As Long)
			lmtOrderNumber = Value
		End Set
	End Property

	Private m_lngLimitQuantityAvailable As Long
	Public Property LimitQuantityAvailable() As Long Implements IBTPosition.LimitQuantityAvailable
		Get
			Return m_lngLimitQuantityAvailable
		End Get
		Set(ByVal Value As Long)
			m_lngLimitQuantityAvailable = Value
		End Set
	End Property

	Public Property LimitRequestedPrice() As Double Implements IBTPosition.LimitRequestedPrice
		Get
			' Unparsable or empty strings read back as 0.
			Return modBridgeTraderHelper.ParseDouble(lmtRequestedPrice, 0)
		End Get
		Set(ByVal Value As Double)
			lmtRequestedPrice = modBridgeTraderHelper.ToStringValue(Value, 0)
		End Set
	End Property

	Public Property LimitTimeInForce() As BridgeTraderTimeInForce Implements IBTPosition.LimitTimeInForce
		Get
			' A non-numeric lmtPosType is passed as text to the helper overload. A numeric one is
			' cast to the position-type enum first. The setter always encodes the value as a Limit
			' order type.
			If Not IsNumeric(lmtPosType) Then Return modBridgeTraderHelper.BridgeTraderTimeInForce_From_PositionType(lmtPosType)
			Return modBridgeTraderHelper.BridgeTraderTimeInForce_From_PositionType(CType(CInt(lmtPosType), BridgeTraderPositionType))
		End Get
		Set(ByVal Value As BridgeTraderTimeInForce)
			lmtPosType = CInt(modBridgeTraderHelper.BridgeTraderPositionType_From_OrderType_TimeInForce(BridgeTraderOrderType.Limit, Value)).ToString
		End Set
	End Property

	''' <summary>
	''' Date when the order is input in the server
	''' </summary>
	<XmlIgnore()> Public Property OrderDate() As DateTime Implements IBTPosition.OrderDate
		Get
			Try
				' Unlike ExpirationDate, there is no empty-string sentinel here, so an empty
				' orderDateStr goes straight to ParseDbDate.
				Return modBridgeTraderHelper.ParseDbDate(orderDateStr)
			Catch ex As FormatException
				' Logs only when a trader is attached, then rethrows with the parse error kept as
				' the inner exception.
				If (m_btl Is Nothing) = False Then DirectCast(m_btl, CBridgeTrader).LogLine("Tried to convert the order date into a datetime", ex, MidebexLogger.LogLevel.Normal)
				' we have to throw the error to have all data:
				Throw New FormatException("Error trying to catch convert a date from the database",
											 ex)
			End Try
		End Get
		Set(ByVal Value As DateTime)
			orderDateStr = modBridgeTraderHelper.FormatDbDate(Value)
		End Set
	End Property

	Private m_lngOrderNumber As Long
	Public Property OrderNumber() As Long Implements IBTPosition.OrderNumber
		Get
			Return m_lngOrderNumber
		End Get
		Set(ByVal Value As Long)
			m_lngOrderNumber = Value
		End Set
	End Property

	Public Property ClientOrderID() As String Implements IBTPosition.ClientOrderID
		Get
			Return m_clientOrderID
		End Get
		Set(ByVal value As String)
			m_clientOrderID = value
		End Set
	End Property

	''' <summary>
	''' OrderType: The type of the order
	''' </summary>
	Public Property OrderType() As BridgeTraderOrderType Implements IBTPosition.OrderType
		Get
			' trade_type stores the position type minus one, so reads add one back; for example,
			' "0" maps to position type 1. A non-numeric trade_type makes CInt throw.
			Return modBridgeTraderHelper.BridgeTraderOrderType_From_PositionType(CType(CInt(trade_type) + 1, BridgeTraderPositionType))
		End Get
		Set(ByVal Value As BridgeTraderOrderType)
			' Re-encodes using the current TimeInForce, so changing the order type keeps the time
			' in force. TimeInForce does the reverse.
			trade_type = (modBridgeTraderHelper.BridgeTraderPositionType_From_OrderType_TimeInForce(Value, TimeInForce) - 1).ToString
		End Set
	End Property

	Private m_lngPositionNumber As Long
	Public Property PositionNumber() As Long Implements IBTPosition.PositionNumber
		Get
			Return m_lngPositionNumber
		End Get
		Set(ByVal Value As Long)
			m_lngPositionNumber = Value
		End Set
	End Property

	''' <summary>
	''' Product code for the trade
	''' </summary>
	Private m_strProduct As String
	Public Property Product() As String Implements IBTPosition.Product
		Get
			Return m_strProduct
		End Get
		Set(ByVal Value As String)
			m_strProduct = Value
		End Set
	End Property

	Private m_lngQuantity As Long
	''' <summary>
	''' Amount of the underlying security that is bought or sold.
	''' </summary>
	Public Property Quantity() As Long Implements IBTPosition.Quantity
		Get
			Return m_lngQuantity
		End Get
		Set(ByVal Value As Long)
			m_lngQuantity = Value
		End Set
	End Property

	''' <summary>
	''' (String) Value for RequestedPrice
	''' </summary>
	Private reqPriceStr As String
	Public Property RequestedPrice() As Double? Implements IBTPosition.RequestedPrice
		Get
			' An empty string means no requested price and returns Nothing. Otherwise the string
			' is parsed, with 0 as the fallback.
			If String.IsNullOrEmpty(reqPriceStr) Then Return Nothing
			Return modBridgeTraderHelper.ParseDouble(reqPriceStr, 0)
		End Get
		Set(ByVal Value As Double?)
			reqPriceStr = modBridgeTraderHelper.ToStringValue(Value, 0)
		End Set
	End Property

	Public Property StopOrderNumber() As Long Implements IBTPosition.StopOrderNumber
		Get
			Return modBridgeTraderHelper.ParseLong(stpOrderNumber)
		End Get
		Set(ByVal Value As Long)
			stpOrderNumber = Value
		End Set
	End Property

	Private m_lngStopQuantityAvailable As Long
	Public Property StopQuantityAvailable() As Long Implements IBTPosition.StopQuantityAvailable
		Get
			Return m_lngStopQuantityAvailable
		End Get
		Set(ByVal Value As Long)
			m_lngStopQuantityAvailable = Value
		End Set
	End Property

	Public Property StopRequestedPrice() As Double Implements IBTPosition.StopRequestedPrice
		Get
			Return modBridgeTraderHelper.ParseDouble(stpRequestedPrice, 0)
		End Get
		Set(ByVal Value As Double)
			stpRequestedPrice = modBridgeTraderHelper.ToStringValue(Value, 0)
		End Set
	End Property

	Public Property StopTimeInForce() As BridgeTraderTimeInForce Implements IBTPosition.StopTimeInForce
		Get
			' Mirrors LimitTimeInForce. The setter always encodes the value as a Stop order type.
			If Not IsNumeric(stopPosType) Then Return modBridgeTraderHelper.BridgeTraderTimeInForce_From_PositionType(stopPosType)
			Return modBridgeTraderHelper.BridgeTraderTimeInForce_From_PositionType(CType(CInt(stopPosType), BridgeTraderPositionType))
		End Get
		Set(ByVal Value As BridgeTraderTimeInForce)
			stopPosType = CInt(modBridgeTraderHelper.BridgeTraderPositionType_From_OrderType_TimeInForce(BridgeTraderOrderType.Stop, Value)).ToString
		End Set
	End Property

	''' <summary>
	''' Data Dictionnary - Value for Strike
	''' </summary>
	Private m_dblStrike As Double
	Public Property Strike() As Double Implements IBTPosition.Strike
		Get
			Return m_dblStrike
		End Get
		Set(ByVal Value As Double)
			m_dblStrike = Value
		End Set
	End Property

	Private _Strategy As OptionStrategies
	''' <summary>
	''' Serialized as "strategy" and omitted when it has its default value of 0.
	''' </summary>
	<XmlElement("strategy")>
	<DefaultValue(0)>
	Public Property Strategy() As OptionStrategies Implements IBTPosition.Strategy
		Get
			Return _Strategy
		End Get
		Set(value As OptionStrategies)
			_Strategy = value
		End Set
	End Property

	Private _Barrier As Double
	<DefaultValue(0)>
	<XmlElement("barrier")>
	Public Property Barrier() As Double Implements IBTPosition.Barrier
		Get
			Return _Barrier
		End Get
		Set(value As Double)
			_Barrier = value
		End Set
	End Property

	''' <summary>
	''' TIF: The TIF for this order.
	''' As given in BridgeTraderInterfaces.BridgeTraderTimeInForce
	''' </summary>
	Public Property TimeInForce() As BridgeTraderTimeInForce Implements IBTPosition.TimeInForce
		Get
			' A non-numeric trade_type yields the sentinel -1 instead of throwing.
			If Not IsNumeric(trade_type) Then Return CType(-1, BridgeTraderTimeInForce)
			Return modBridgeTraderHelper.BridgeTraderTimeInForce_From_PositionType(CType(CInt(trade_type) + 1, BridgeTraderPositionType))
		End Get
		Set(ByVal Value As BridgeTraderTimeInForce)
			trade_type = (modBridgeTraderHelper.BridgeTraderPositionType_From_OrderType_TimeInForce(OrderType, Value) - 1).ToString
		End Set
	End Property

	Public ReadOnly Property TransactionType() As BridgeTraderTxnTypes Implements IBTPosition.TransactionType
		Get
			' Uses the same txn_type codes as isSpot, isOption and isForward. Non-numeric values
			' map to -1.
			If Not IsNumeric(txn_type) Then Return CType(-1, BridgeTraderTxnTypes)
			Return CType(CInt(txn_type), BridgeTraderTxnTypes)
		End Get
	End Property

	''' <summary>
	''' Multiplier set on an LP by LP basis.
	''' If no multiplier is set, the value is 1.
	''' </summary>
	Public ReadOnly Property Multiplier() As Double Implements IBTPosition.Multiplier
		Get
			' A non-numeric or missing multiplier string reads as 1.
			If IsNumeric(multiplierStr) Then Return modBridgeTraderHelper.ParseDouble(multiplierStr, 0)
			Return 1
		End Get
	End Property

	''' <summary>
	''' Value of the position
	''' </summary>
	Friend ReadOnly Property PositionValue() As Double
		Get
			Dim r As Double = 0
			Dim d As Double
			Dim obs As Double

			' New options are valued from their fill price, or from the offset of the position
			' being closed at the close exchange rate. New non-option opens are worth 0. New
			' non-option closes use IBTOpenPosition.Value, so this instance must implement that
			' interface or the cast throws.
			If NewOrder Then
				If isOption Then
					d = Filled
					obs = OpenExchangeRate
					If (PositionBeingClosed Is Nothing) = False Then
						d = PositionBeingClosed.Offset
						obs = CloseExchangeRate
					End If
					' Example: a bought option with d 2, obs 1, ContractSize 100 and Quantity 3
					' gives 2×100×1×3 = 600. The buy side makes it -600.
					r = SpotOpenValue(d, obs, Quantity)
				ElseIf isOpen Then
					r = 0
				Else
					r = CType(Me, IBTOpenPosition).Value
				End If
			ElseIf opening_value_raw.Length > 0 Then
				If IsNumeric(opening_value_raw) Then
					r = Val(opening_value_raw)
				End If
			End If

			Return r
		End Get
	End Property

	''' <summary>
	''' Imports a close order for the given open position
	''' </summary>
	Friend Sub ImportOpenOrder(ByRef OrderClose As IOrderClose, ByRef OpenOrder As IBTOpenPosition, ByRef BTL As IBridgeTrader, OrderDate As Date, ExchangeRate As Double, value_curr As String)
		' Builds a new closing order against an existing open position. The side is reversed, and
		' the contract terms are copied from the open order, which must be a CBTOpenPosition for
		' the casts below.
		Me.NewOrder = True
		Me.BTL = BTL
		Me.OrderDate = OrderDate
		Me.ReferenceOrder = OrderClose
		Me.Product = OpenOrder.Product
		' Encodes the close order's type and time in force as a position type minus one, matching
		' the OrderType getter.
		Me.trade_type = (modBridgeTraderHelper.BridgeTraderPositionType_From_OrderType_TimeInForce(OrderClose.OrderType, OrderClose.TimeInForce) - 1).ToString
		If OpenOrder.isBuy Then
			buyInd = "SELL"
		Else
			buyInd = "BUY"
		End If
		Me.txn_type = CType(OpenOrder, CBTPosition).txn_type
		Me.putInd = CType(OpenOrder, CBTOpenPosition).putInd
		Me.ContractSize = OpenOrder.ContractSize
		Me.ExpirationDate = OpenOrder.ExpirationDate
		Me.Strike = OpenOrder.Strike
		Me.RequestedPrice = OrderClose.RequestedPrice
		Me.Filled = RequestedPrice.GetValueOrDefault()
		' A missing (Nothing) or non-positive close quantity fails this test, so the whole open
		' quantity is closed.
		If OrderClose.Quantity > 0 Then
			Me.Quantity = OrderClose.Quantity.Value
		Else
			Me.Quantity = OpenOrder.Quantity
		End If
		' The override applies only when it is greater than zero. Nothing also fails this
		' comparison.
		If OrderClose.CommissionOverride > 0 Then
			Me.ComissionPerQty = Val(OrderClose.CommissionOverride)
			Me.m_blnCommissionOverride = True
		End If
		Me.OpenExchangeRate = OpenOrder.OpenExchangeRate
		Me.CloseExchangeRate = ExchangeRate
		Me.value_currency = value_curr
		' PositionValue reads this to value the close from the open position's offset at the close
		' rate.
		Me.PositionBeingClosed = OpenOrder
		Me.AccountNumber = OpenOrder.AccountNumber
		Me.openind = "2"
	End Sub

	''' <summary>
	''' This is used for orders sent by old brokers
	''' </summary>
	''' <param name="OpenOrder"></param>
	''' <param name="BTL"></param>
	Public Sub ImportOpenOrder(ByRef OpenOrder As IOrderOpen, ByRef BTL As IBridgeTrader, OrderDate As Date, ExchangeRate As Double, TransactionCurrency As String, ContractSize As Double, UnderlyingSpotPrice As Double)
		Dim sym As String
		' Resolves the product as the symbol's long name through the CBridgeTrader default
		' indexer, so BTL must be that implementation.
		sym = DirectCast(BTL, CBridgeTrader)(OpenOrder.Symbol).SymbolLongName
		Me.ImportOpenOrder(OpenOrder, BTL, sym, OrderDate, ExchangeRate, TransactionCurrency, ContractSize, UnderlyingSpotPrice)
	End Sub

	''' <summary>
	''' This is used for orders sent by old brokers
	''' </summary>
	''' <param name="OpenOrder"></param>
	''' <param name="BTL"></param>
	Friend Sub ImportOpenOrder(ByVal OpenOrder As IOrderOpen, ByVal BTL As IBridgeTrader, ByVal product As String, OrderDate As Date, ExchangeRate As Double, TransactionCurrency As String, ContractSize As Double, UnderlyingSpotPrice As Double)
		Me.NewOrder = True
		Me.BTL = BTL
		Me.OrderDate = OrderDate
		Me.OpenExchangeRate = ExchangeRate
		Me.value_currency = TransactionCurrency
		Me.ContractSize = ContractSize
		Me.ReferenceOrder = OpenOrder
		' txn_type is set only for the spot and option order interfaces. Any other implementation
		' leaves it unchanged.
		If TypeOf OpenOrder Is IOrderOpenSpot Then
			txn_type = "0"
		End If
		If (TypeOf OpenOrder Is IOrderOpenOption) Then
			txn_type = "1"
			putInd = (If(CType(OpenOrder, IOrderOpenOption).OptionType = BridgeTraderOptionType.Call, "CALL", "PUT"))
			Me.ExpirationDate = CType(OpenOrder, IOrderOpenOption).ExpireDate
			Me.Strike = CType(OpenOrder, IOrderOpenOption).Strike
			Me.underlying_spot_price = UnderlyingSpotPrice
		End If
		Me.RequestedPrice = OpenOrder.RequestedPrice
		Me.Filled = OpenOrder.RequestedPrice.GetValueOrDefault()
		Me.Quantity = OpenOrder.Quantity
		Me.AccountNumber = OpenOrder.PersonNumber
		buyInd = (If((OpenOrder.BuyIndicator = BridgeTraderBuyIndicator.Buy), "BUY", "SELL"))
		' Any supplied override is used, including 0. By contrast, the close import requires the
		' override to be greater than zero.
		If OpenOrder.CommissionOverride.HasValue Then
			Me.ComissionPerQty = OpenOrder.CommissionOverride.GetValueOrDefault()
			Me.m_blnCommissionOverride = True
		End If
		Me.openind = "1"
		Me.Product = product
		Me.trade_type = (modBridgeTraderHelper.BridgeTraderPositionType_From_OrderType_TimeInForce(OpenOrder.OrderType, OpenOrder.TimeInForce) - 1).ToString
	End Sub

	''' <summary>
	''' Converts a price-based amount to cash. For ContractSize below 1000, the value is multiplied
	''' by quantity before rounding. Otherwise the per-unit value is rounded first and then
	''' multiplied by quantity through Divisor.
	''' </summary>
	Default Friend ReadOnly Property SpotValue(ByVal orderValue As Double, ByVal unitStr As Double, ByVal TransactionQuantity As Long) As Double
		Get
			Dim PnlValue As Double = (orderValue * ContractSize * unitStr)
			Dim Divisor As Double = CDbl(1)
			' Example: a value of 1.2345 with ContractSize 100000, rate 1 and quantity 2 gives a
			' per-unit 123450, rounded and then doubled to 246900.
			If ContractSize < 1000 Then
				PnlValue *= TransactionQuantity
			Else
				Divisor = CDbl(TransactionQuantity)
			End If
			Return modBridgeTraderHelper.Round(PnlValue, CashRoundingLength) * Divisor
		End Get
	End Property

	Friend Function SpotOpenValue(ByVal orderValue As Double, ByVal unitStr As Double, ByVal TransactionQuantity As Long) As Double
		Dim side As Integer

		' Buys are negative because cash is paid, and sells are positive.
		If isBuy = True Then
			side = -1
		Else
			side = 1
		End If

		Return side * SpotValue(orderValue, unitStr, TransactionQuantity)
	End Function

	''' <summary>
	''' This is not actually the base currency of the product, but rather the currency in which the opening value was converted to USD
	''' </summary>
	Public ReadOnly Property BaseCurrency As String Implements IBTPosition.BaseCurrency
		Get
			' Returns value_currency, which the imports set. It also selects the rounding
			' decimals.
			Return value_currency
		End Get
	End Property

	Private m_strLPname As String
	Public Property LP() As String
		Get
			Return m_strLPname
		End Get
		Set(ByVal Value As String)
			m_strLPname = Value
		End Set
	End Property

	''' <summary>
	''' Filled
	''' </summary>
	Public Property LPFilled() As Double
		Get
			' Reads return NaN when lp_filled is not numeric, so callers can tell "no LP fill"
			' apart from 0.
			Dim dblTmp As Double = Double.NaN
			Try
				If IsNumeric(lp_filled) = True Then dblTmp = CDbl(lp_filled)
			Catch ex As Exception

			End Try
			Return dblTmp
		End Get
		Set(ByVal Value As Double)
			lp_filled = modBridgeTraderHelper.ToStringValue(Value, 0)
		End Set
	End Property

	Private m_strLPorderID As String
	Public Property LPOrderId As String Implements IBTPosition.LPOrderId
		Get
			Return m_strLPorderID
		End Get
		Set(ByVal Value As String)
			m_strLPorderID = Value
		End Set
	End Property

	Private m_blnCommissionOverride As Boolean

	Public ReadOnly Property TotalQuantity As Double Implements IBTPosition.TotalQuantity
		Get
			' Notional units: ContractSize times the number of contracts.
			Return CDbl(ContractSize * Quantity)
		End Get
	End Property

	Public ReadOnly Property CashRoundingLength As Integer Implements IBTPosition.CashRoundingLength
		Get
			' Throws when no trader is attached or it is not a CBridgeTrader.
			Return DirectCast(m_btl, CBridgeTrader).GetCurrencyDecimals(BaseCurrency)
		End Get
	End Property

	Protected Overridable ReadOnly Property PnL() As Double Implements IBTPosition.PnL
		Get
			Dim r As Double = 0

			' Spot profit is the signed price move times the close exchange rate. Options reverse
			' the signed opening value and add the closing value. The intrinsic strike-based
			' branch applies only when trade_type is literally "STRADDLE".
			If isSpot Then
				r = SpotValue(SpotPriceDifference(Filled, OpenFilled), CloseExchangeRate, Quantity)
			ElseIf isOption Then
				r = -1 * SpotOpenValue(OpenFilled, OpenExchangeRate, Quantity)
				If trade_type = "STRADDLE" Then
					If isPut And Strike > Filled Then
						r += SpotOpenValue(Strike - Filled, CloseExchangeRate, Quantity)
					ElseIf isCall And Strike < Filled Then
						r += SpotOpenValue(Filled - Strike, CloseExchangeRate, Quantity)
					End If
				Else
					r += SpotOpenValue(Filled, CloseExchangeRate, Quantity)
				End If
			End If
			' Closing adjustments minus this order's fees are rounded first. Opening fees and
			' adjustments are then prorated by the closed share. With OpenFees 10, Quantity 3 and
			' OriginalOpenQuantity 4, 7.5 is deducted.
			Return modBridgeTraderHelper.Round(modBridgeTraderHelper.Round(r + CloseAdjustments - Fees, CashRoundingLength) - (OpenFees + OpenAdjustments) * (Quantity / OriginalOpenQuantity), CashRoundingLength)
		End Get
	End Property

	Friend Function SpotPriceDifference(ByVal closePrice As Double, ByVal openPrice As Double) As Double
		Dim result As Double
		Dim side As Integer

		' The side is this order's own. For a closing sell with an open price of 1.10 and a close
		' price of 1.12, the result is -1×(1.10-1.12) = 0.02. A close price of zero or below gives
		' 0.
		If closePrice > 0 Then
			side = 1
			If isSell Then side = -1
			result = side * (openPrice - closePrice)
		Else
			result = 0
		End If

		Return result
	End Function

	Private ReadOnly Property Book As BridgeTraderBookType Implements IBTPosition.Book
		Get
			' Orders with no LP order ID count as BBook, and any LP order ID makes them ABook.
			If String.IsNullOrEmpty(LPOrderId) Then
				Return BridgeTraderBookType.BBook
			End If
			Return BridgeTraderBookType.ABook
		End Get
	End Property
End Class
