' Holds spread increments for each symbol and account, loaded from XML, and answers spot and
' option bid/ask queries. Each answer adds an account's own increment to those of the office or
' group above it. ImportXML must run first: it resets all state and fills mSpreadsBySymbol and
' mSymbolLookup through AddSpreadValue. The four increment methods go through GetSpreadValue,
' which reads mSpreadCache or builds a total with the recursive AccumulateSpread and then caches
' it. ExportSingleXML walks the imported symbols and writes those totals back out as XML for one
' account.
Imports BridgeTraderInterfaces
Imports FxBPricesInterfaces
Imports System.Text

Imports System.Xml

Public Class CSpreads
	Implements BridgeTraderInterfaces.ISpreads

	''' <summary>
	''' Writes one SpreadInfo per imported symbol key, each holding a spot entry (type 0) and an
	''' options entry (type 1). The Ask and Bid values come from the increment methods, so they are
	''' accumulated totals, not raw imported values. InvariantCulture keeps "." as the decimal mark,
	''' so 0.5 is written as "0.5" under any locale.
	''' </summary>
	Public Function ExportSingleXML(ByVal AccountNumber As String) As String Implements ISpreads.ExportSingleXML
		Dim sb As New StringBuilder("<SpreadList>")

		' Loop the dictionary
		For Each llItem As SymbolKey In mSpreadsBySymbol.Keys

			sb.Append("<SpreadInfo IsSpreadInfo=""1"" >")
			' Spot Spreads
			sb.Append("<Spread AccountName=""" & AccountNumber & """ " &
					  "BridgeTransactionType=""0"" " &
					  "Ask=""" & SpotAskIncrement(AccountNumber, llItem.Symbol).ToString(System.Globalization.CultureInfo.InvariantCulture) & """ " &
					  "Bid=""" & SpotBidIncrement(AccountNumber, llItem.Symbol).ToString(System.Globalization.CultureInfo.InvariantCulture) & """ " &
					  "Id=""" & llItem.Id & """ " &
					  "Symbol=""" & llItem.Symbol & """/>")

			' Options Spreads
			sb.Append("<Spread " &
					  "AccountName=""" & AccountNumber & """ " &
					  "BridgeTransactionType=""1"" " &
					  "Ask=""" & OptionAskIncrement(AccountNumber, llItem.Symbol).ToString(System.Globalization.CultureInfo.InvariantCulture) & """ " &
					  "Bid=""" & OptionBidIncrement(AccountNumber, llItem.Symbol).ToString(System.Globalization.CultureInfo.InvariantCulture) & """ " &
					  "Id=""" & llItem.Id & """ " &
					  "Symbol=""" & llItem.Symbol & """ />")
			sb.Append("</SpreadInfo>")
		Next

		sb.Append("</SpreadList>")

		Return sb.ToString
	End Function

	''' <summary>
	''' An empty string leaves all existing data untouched. Any other text throws away every earlier
	''' symbol, account entry and cached total before parsing.
	''' </summary>
	Friend Sub ImportXML(ByVal xmlText As String)
		' <SpreadInfo>
		' <Spread AccountName="" . . . . >
		If xmlText.Length > 0 Then
			mSpreadsBySymbol = New Dictionary(Of SymbolKey, Dictionary(Of AccountTxnKey, SpreadEntry))
			mSymbolLookup = New Dictionary(Of String, SymbolKey)
			' The cache is replaced too, so totals built from the old data cannot outlive it.
			mSpreadCache = New SymbolSpreads

			Dim xmlDoc As New XmlDocument
			' With no resolver, the loader does not fetch external DTDs or entities named in the
			' text.
			xmlDoc.XmlResolver = Nothing
			xmlDoc.LoadXml(xmlText)

			For Each child As XmlNode In xmlDoc.DocumentElement.ChildNodes

				Dim symbol As String = ""
				Dim BridgeTraderTransType As Integer = 0
				Dim newValue As SpreadEntry
				Select Case child.Name
					Case "Spread"
						newValue = New SpreadEntry
						' The flag is set once for each child, so the kind of the last child
						' decides whether totals walk the account hierarchy.
						mUseAccountHierarchy = False
						' Values come from child elements with these names. The Id element holds
						' the symbol id, not a transaction type.
						BridgeTraderTransType = CInt(child.SelectSingleNode("Id").InnerText)
						symbol = child.SelectSingleNode("Symbol").InnerText

						newValue.AccountNumber = child.SelectSingleNode("Account").InnerText
						newValue.TxnType = CType(CInt(child.SelectSingleNode("BridgeTransactionType").InnerText), BridgeTraderInterfaces.BridgeTraderTxnTypes)
						newValue.Ask = Double.Parse(child.SelectSingleNode("Ask").InnerText, System.Globalization.CultureInfo.InvariantCulture)
						newValue.Bid = Double.Parse(child.SelectSingleNode("Bid").InnerText, System.Globalization.CultureInfo.InvariantCulture)
						AddSpreadValue(BridgeTraderTransType, symbol, newValue)
					Case ""
						mUseAccountHierarchy = True
						BridgeTraderTransType = CInt(GetAttributeValue(child, "", ""))
						symbol = GetAttributeValue(child, "", "")

						For Each spreadNode As XmlNode In child.ChildNodes
							newValue = New SpreadEntry
							newValue.AccountNumber = GetAttributeValue(spreadNode, "", "")
							newValue.TxnType = CType(CInt(GetAttributeValue(spreadNode, "", "")), BridgeTraderInterfaces.BridgeTraderTxnTypes)
							newValue.Ask = Double.Parse(GetAttributeValue(spreadNode, "", ""), System.Globalization.CultureInfo.InvariantCulture)
							newValue.Bid = Double.Parse(GetAttributeValue(spreadNode, "", ""), System.Globalization.CultureInfo.InvariantCulture)
							AddSpreadValue(BridgeTraderTransType, symbol, newValue)
						Next
				End Select

			Next
		End If


	End Sub

	''' <summary>
	''' Files one imported entry under its symbol key and under its account number and transaction
	''' type. The first time a symbol key is seen, both its symbol text and its id text are
	''' registered in mSymbolLookup. Dictionary.Add throws on a repeated key, so these inputs fail:
	''' the same account and type twice for one symbol, or a symbol text or id that is already
	''' registered.
	''' </summary>
	Private Sub AddSpreadValue(symbolId As Integer,
							   symbol As String,
							   spreadValueItem As SpreadEntry)
		Dim bridgeSymbolKey As SymbolKey
		Dim accountKey As AccountTxnKey
		Dim accountSpreads As Dictionary(Of AccountTxnKey, SpreadEntry)
		bridgeSymbolKey.Id = symbolId
		bridgeSymbolKey.Symbol = symbol

		accountKey.AccountNumber = spreadValueItem.AccountNumber
		accountKey.TxnType = spreadValueItem.TxnType

		' Structure keys compare field by field, so the same Id and Symbol always find the same
		' inner dictionary.
		If mSpreadsBySymbol.ContainsKey(bridgeSymbolKey) = False Then
			accountSpreads = New Dictionary(Of AccountTxnKey, SpreadEntry)
			mSpreadsBySymbol.Add(bridgeSymbolKey, accountSpreads)
			mSymbolLookup.Add(bridgeSymbolKey.Symbol, bridgeSymbolKey)
			mSymbolLookup.Add(bridgeSymbolKey.Id.ToString, bridgeSymbolKey)
		Else
			accountSpreads = mSpreadsBySymbol.Item(bridgeSymbolKey)
		End If

		accountSpreads.Add(accountKey, spreadValueItem)
		mSpreadsBySymbol.Item(bridgeSymbolKey) = accountSpreads

	End Sub




	''' <summary>
	''' Returns the default key, with Id 0 and Symbol Nothing, when the text was never registered.
	''' </summary>
	Private Function GetSymbolKey(BridgeTraderSymbol As String) As SymbolKey
		If mSymbolLookup.ContainsKey(BridgeTraderSymbol) Then
			Return mSymbolLookup.Item(BridgeTraderSymbol)
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Returns the accumulated ask or bid increment for an account, symbol and transaction type. A
	''' symbol that was never imported gives 0 and is not cached. A cache hit returns the stored
	''' total. A miss starts from a zeroed entry, adds up through AccumulateSpread and stores the
	''' result under symbol id, account and type. Later calls for the same triple then skip the
	''' hierarchy walk until the next import.
	''' </summary>
	Private Function GetSpreadValue(AccountNumber As String, BridgeSymbol As String, BridgeTxnType As BridgeTraderInterfaces.BridgeTraderTxnTypes, PriceValueType As FxBPricesInterfaces.PriceValueTypes) As Double

		Dim result As Double = Nothing
		Dim igs As SpreadEntry = Nothing

		' Get the symbol key
		If Not mSymbolLookup.ContainsKey(BridgeSymbol) Then Return 0
		Dim bridgeSymbolKey As SymbolKey = GetSymbolKey(BridgeSymbol)
		Dim accountNumberValues As AccountSpreads = Nothing
		Dim txnTypeValues As TxnTypeSpreads = Nothing
		Dim isCached As Boolean = False

		' TryGetValue leaves the variable as Nothing on a miss, which the Nothing checks below
		' rely on.
		mSpreadCache.TryGetValue(bridgeSymbolKey.Id, accountNumberValues)

		' Grab the txn values
		If accountNumberValues IsNot Nothing Then
			accountNumberValues.TryGetValue(AccountNumber, txnTypeValues)
		End If

		' grab the spread value
		If txnTypeValues IsNot Nothing Then
			If txnTypeValues.TryGetValue(BridgeTxnType, igs) Then
				isCached = True
			End If
		End If

		If Not isCached Then
			' igs is still all zeros here, so the sum starts at 0 for both ask and bid.
			igs.AccountNumber = AccountNumber
			igs.TxnType = BridgeTxnType
			AccumulateSpread(AccountNumber, BridgeSymbol, BridgeTxnType, igs)

			If txnTypeValues Is Nothing Then
				txnTypeValues = New TxnTypeSpreads
			End If
			' Item assignment adds the entry or replaces it, so the nested dictionaries are built
			' on demand.
			txnTypeValues.Item(BridgeTxnType) = igs

			If accountNumberValues Is Nothing Then
				accountNumberValues = New AccountSpreads
			End If
			accountNumberValues.Item(AccountNumber) = txnTypeValues
			mSpreadCache.Item(bridgeSymbolKey.Id) = accountNumberValues
		End If

		If PriceValueType = FxBPricesInterfaces.PriceValueTypes.AskValue Then
			result = igs.Ask
		Else
			result = igs.Bid
		End If

		Return result
	End Function

	''' <summary>
	''' Adds the account's own imported ask and bid for this symbol and type to spreadValue, which
	''' is passed ByRef so that recursive calls add to the same total. Example: the account has its
	''' own spot ask 0.2, and its office has 0.3 with no further parent, so the total is 0.5. An
	''' account with no entry adds nothing, but the walk still goes on to its parent.
	''' </summary>
	Private Sub AccumulateSpread(AccountNumber As String,
								 BridgeSymbol As String,
								 BridgeTxnType As BridgeTraderInterfaces.BridgeTraderTxnTypes,
								 ByRef spreadValue As SpreadEntry)

		Dim itm As BridgeTraderInterfaces.accountInfoStruct = Nothing

		If mAccountList IsNot Nothing Then
			' Get the account information
			Dim accounts As Hashtable = mAccountList.GetAccounts
			If accounts IsNot Nothing Then
				' The account table is keyed by Integer, so the account text is converted before
				' the lookup.
				If accounts.ContainsKey(CInt(AccountNumber)) Then
					itm = CType(accounts.Item(CInt(AccountNumber)), BridgeTraderInterfaces.accountInfoStruct)
				End If
			End If
		End If

		Dim bridgeSymbolKey As SymbolKey = GetSymbolKey(BridgeSymbol)

		Dim accountSpreads As Dictionary(Of AccountTxnKey, SpreadEntry)


		If mSpreadsBySymbol.ContainsKey(bridgeSymbolKey) = True Then

			accountSpreads = mSpreadsBySymbol.Item(bridgeSymbolKey)
			Dim accountKey As AccountTxnKey
			accountKey.AccountNumber = AccountNumber
			accountKey.TxnType = BridgeTxnType
			If accountSpreads.ContainsKey(accountKey) = True Then
				Dim otherSpreadvalue = accountSpreads.Item(accountKey)
				spreadValue.Ask += otherSpreadvalue.Ask
				spreadValue.Bid += otherSpreadvalue.Bid
			End If

		End If

		' Add the spreads of the office / group the account belongs to
		If mUseAccountHierarchy Then
			' And binds tighter than Or, so this reads as type 1, or type 4 with no group, or type
			' 6. These accounts go on to their office number.
			If itm.PersonType = 1 Or itm.PersonType = 4 And itm.GroupNumber <= 0 Or itm.PersonType = 6 Then
				AccumulateSpread(itm.OfficeNumber.ToString, BridgeSymbol, BridgeTxnType, spreadValue)
			ElseIf itm.PersonType = 2 Or itm.PersonType = 5 Then
				' Types 2 and 5 go on to the entry filed under an empty account number.
				AccumulateSpread("", BridgeSymbol, BridgeTxnType, spreadValue)
			ElseIf itm.PersonType = 4 And itm.GroupNumber > 0 Then
				' Type 4 with a group goes on to the group number.
				AccumulateSpread(itm.GroupNumber.ToString, BridgeSymbol, BridgeTxnType, spreadValue)
			End If
		End If


	End Sub

	''' <summary>
	''' Spot bid total for the account, through the cached path in GetSpreadValue.
	''' </summary>
	Private Function SpotBidIncrement(AccountNumber As String, Symbol As String) As Double Implements ISpreads.SpotBidIncrement
		Return GetSpreadValue(AccountNumber,
							  Symbol,
							  BridgeTraderInterfaces.BridgeTraderTxnTypes.SpotMode,
							  FxBPricesInterfaces.PriceValueTypes.BidValue)
	End Function

	''' <summary>
	''' Spot ask total, computed the same way.
	''' </summary>
	Private Function SpotAskIncrement(AccountNumber As String, Symbol As String) As Double Implements ISpreads.SpotAskIncrement
		Return GetSpreadValue(AccountNumber,
					 Symbol,
					 BridgeTraderInterfaces.BridgeTraderTxnTypes.SpotMode,
					 FxBPricesInterfaces.PriceValueTypes.AskValue)
	End Function

	''' <summary>
	''' Options bid total, computed the same way.
	''' </summary>
	Private Function OptionBidIncrement(AccountNumber As String, Symbol As String) As Double Implements ISpreads.OptionBidIncrement
		Return GetSpreadValue(AccountNumber,
					 Symbol,
					 BridgeTraderInterfaces.BridgeTraderTxnTypes.OptionsMode,
					 FxBPricesInterfaces.PriceValueTypes.BidValue)
	End Function

	''' <summary>
	''' Options ask total, computed the same way.
	''' </summary>
	Private Function OptionAskIncrement(AccountNumber As String, Symbol As String) As Double Implements ISpreads.OptionAskIncrement
		Return GetSpreadValue(AccountNumber,
					 Symbol,
					 BridgeTraderInterfaces.BridgeTraderTxnTypes.OptionsMode,
					 FxBPricesInterfaces.PriceValueTypes.AskValue)
	End Function


	''' <summary>
	''' An account's own increment for one transaction type. Inside the cache it holds the
	''' accumulated total instead.
	''' </summary>
	Private Structure SpreadEntry
		Public AccountNumber As String

		Public TxnType As BridgeTraderInterfaces.BridgeTraderTxnTypes
		Public Ask As Double
		Public Bid As Double
	End Structure

	''' <summary>
	''' Pairs the symbol's numeric id with its text. Both take part in key equality.
	''' </summary>
	Private Structure SymbolKey
		Public Id As Integer
		Public Symbol As String
	End Structure
	Private Structure AccountTxnKey
		Public AccountNumber As String
		Public TxnType As BridgeTraderInterfaces.BridgeTraderTxnTypes
	End Structure
	''' <summary>
	''' Raw imported increments: symbol key, then account number and transaction type. Totals are
	''' never written here.
	''' </summary>
	Private mSpreadsBySymbol As New Dictionary(Of SymbolKey, Dictionary(Of AccountTxnKey, SpreadEntry))
	''' <summary>
	''' Resolves either the symbol text or its id as text to the full key.
	''' </summary>
	Private mSymbolLookup As New Dictionary(Of String, SymbolKey)

	Private Class AccountSpreads
		' Account 
		Inherits Dictionary(Of String, TxnTypeSpreads)
	End Class
	Private Class TxnTypeSpreads
		' Txn type
		Inherits Dictionary(Of BridgeTraderInterfaces.BridgeTraderTxnTypes, SpreadEntry)
	End Class
	' True to add the spreads of the office / group an account belongs to
	Private mUseAccountHierarchy As Boolean = True

	Private Class SymbolSpreads
		Inherits Dictionary(Of Integer, AccountSpreads)
	End Class
	''' <summary>
	''' Accumulated totals by symbol id, then account number, then transaction type. Cleared only by
	''' ImportXML.
	''' </summary>
	Private mSpreadCache As New SymbolSpreads

	''' <summary>
	''' Supplies the account details that AccumulateSpread uses to find an account's office or
	''' group.
	''' </summary>
	Private mAccountList As BridgeTraderInterfaces.IAccountInfoList


	Public Sub New(ByRef accountList As BridgeTraderInterfaces.IAccountInfoList)
		mAccountList = accountList
	End Sub


End Class
