' Works out the margin for one account's open positions in a single product and returns it as a
' positive amount in the account currency. Account and product come from the first position, and
' the margin method comes from per-account, per-product configuration. Method 0 revalues every
' position under 16 price and volatility scenarios, totals each scenario and uses the worst loss.
' The NFA method applies a flat percentage to the notional. Both paths fill a
' MarginScenarioDataRowCollection and hand it to OnMarginCalculated before returning.
Imports BridgeTraderInterfaces
Imports FXBPricesInterfaces
Imports FxBPrices

Partial Public Class CBTAccount
       Implements BridgeTraderInterfaces.IBTAccount

#Region "Margin Calculations"

#Region "Margin companies & instruments"


#Region "CalculateMargin"

    Private Function CalculateMargin(ByVal ScenarioKey As String, ByRef OpenPositions As IEnumerable(Of BridgeTraderInterfaces.IBTOpenPosition), ByRef CP As FxBPricesInterfaces.ICompanyPrices, ByVal BasePrice As Double) As Double

        Dim GFTS As Boolean = True
        Dim Result As Double = 0

        If OpenPositions Is Nothing Then Return Result
        If OpenPositions.Count <= 0 Then Return Result

        ' Account number and product are read from the first position only, and the other
        ' positions are not checked against them.
        Dim FirstPosition As IBTPosition = OpenPositions.ElementAtOrDefault(0)

        Dim AccountNumber As Integer
        Dim Product As String
        ' Any failure here is rethrown as "Argument Error" with the original as inner exception,
        ' including a non-numeric account number, a null product, a zero account or an empty
        ' product.
        Try
            AccountNumber = CInt(FirstPosition.AccountNumber)
            Product = FirstPosition.Product
            If AccountNumber = 0 Then Throw New Exception("Invalid Account #")
            If Product.Length = 0 Then Throw New Exception("Invalid product")
        Catch ex As Exception
            Throw New Exception("Argument Error", ex)
        End Try
        Dim CompanyID As String = CP.Symbol.ID
        Dim Scenario As SPANScenarioValues = GetSPANScenarioValues(OpenPositions, Product)
        Dim SAMMarginValue As Double
        Dim MarginPercent As Double
        ' GFTS is fixed True, so the contract-multiplier SAM value or its configured default is
        ' the value used as MarginPercent.
        If GFTS Then
            SAMMarginValue = CP.Settings.GetSAMData(FxBPricesInterfaces.SAMDataValues.ContractMultiplier)
            If Scenario.UnderlyingQuantity <> 0 Then
                MarginPercent = SAMMarginValue
            Else
                ' With no underlying quantity in the scenario, configuration may replace the SAM
                ' value, which serves as the default when nothing is configured.
                MarginPercent = m_btl.RemotingClient.Configuration.GetConfigurationDouble(AccountNumber, Product, "defaultproductmargincontractsize", "Get contract position size per product", SAMMarginValue)
            End If
        Else
            Try
                MarginPercent = CP.Settings.GetSAMData(FxBPricesInterfaces.SAMDataValues.UnderlyingBasisMargin)
            Catch ex As Exception
                Throw New Exception("Unable to calculate margin. Calculation method indicates the underlying margin basis should be used to calculate margin, but the underlying margin basis is not set on the settlement account.", ex)
            End Try
        End If

        ' The configured integer is cast to MarginCalcStyle with a default of 0. A value of 0
        ' selects the scenario path, and a value matching NFA selects the notional path.
        Dim MarginCalculationMethod As MarginCalcStyle = CType(m_btl.RemotingClient.Configuration.GetConfigurationInt(AccountNumber, Product, "marginmethodperaccountandproduct", "Get margin calculation method per product account", 0), MarginCalcStyle)

        ' Rows for every position and scenario go into this collection, which also tracks the
        ' lowest scenario total and the final MarginValue.
        Dim SPANSRows As MarginScenarioDataRowCollection = New MarginScenarioDataRowCollection(ScenarioKey, AccountNumber, CP.Symbol, MarginCalculationMethod, #9/9/9999#)
        Dim LotSize As Double = CP.Settings.GetSAMData(FxBPricesInterfaces.SAMDataValues.LotSize)
        ' Double.MinValue means no override is configured; the check before volatility is used
        ' depends on this value.
        Dim ConfiguredVolatility As Double = m_btl.RemotingClient.Configuration.GetConfigurationDouble(AccountNumber, Product, "spanvolatilityoverride", "Get SPAN volatility override", Double.MinValue)
        Dim MinimumVolatility As Double = m_btl.RemotingClient.Configuration.GetConfigurationDouble(AccountNumber, Product, "margindepositpercent", "Get margin deposit percent", 10)
        ' The configured scan range is a percent, so 33 becomes 0.33.
        Dim VolatilityScan As Double = GetVolatilityScanRange(AccountNumber, Product) / 100
        Dim UnderlyingBasis As Double = BasePrice

        Dim NFARow As MarginScenarioDataRow
        Dim NoPositions As Boolean
        Dim UseFixedMargin As Boolean
        Dim DictionaryPriceAtExpiry As Dictionary(Of IBTPosition, PositionValuation)
        Dim ScenarioResults As ScenarioResultTable
        Dim Container As COpenPositionsContainer
        Dim Currency As String
        Dim c1 As Integer
        Dim rateMult As Double
        Dim MarginValue3 As Double
        Dim IBTP As IBTPosition
        Dim SpanDataRow As MarginScenarioDataRow
        Dim PriceAtExpiry As PositionValuation
        Dim ScenarioResult As Double?
        Dim Volatility As Double
        Dim PositionAt As IBTOpenPosition
        Dim Quantity As Long
        Dim CurrentPrice As Double, ForwardRate As Double, OptionVolatility As Double
        Dim DomesticInterest As Double, ForeignInterest As Double
        Dim OptionsDepth As COptionQuote.accountOptionDataCacheList
        Dim PriceType As PriceValueTypes
        Dim CO As IOptionQuote
        Dim DaysToExpiry As Double
        Dim InterestData As COptionQuote.accountOptionDataCache
        Dim StatusText As String
        Dim ScenarioPrice As Double, ScenarioVolatility As Double, ScenarioOptionPrice As Double

        If MarginCalculationMethod = 0 Then

            ' NoPositions only decides whether a result is produced after the loop; the 16
            ' scenarios run either way.
            NoPositions = True
            If Scenario.ShortQuantity > 0 OrElse Scenario.LongQuantity > 0 Then
                NoPositions = False
            End If

            ' Values up to 50 are taken as a percent, so 5 becomes 0.05. Larger values are a fixed
            ' amount turned into a fraction of notional. For example, 2000 / (100000 lot × 1
            ' multiplier × 1.25 basis) gives 0.016.
            If MarginPercent <= 50 Then
                UseFixedMargin = False
                MarginPercent /= 100
            Else
                UseFixedMargin = True
                MarginPercent /= LotSize * Scenario.ContractMultiplier * UnderlyingBasis
            End If

            Dim swFirst As DateTime = Date.UtcNow

            c1 = 1
            DictionaryPriceAtExpiry = New Dictionary(Of IBTPosition, PositionValuation)
            ScenarioResults = New ScenarioResultTable

            'Start the main loop
            While c1 <= 16

                rateMult = 0

                Select Case c1
                    Case 1, 2
                        rateMult = -1
                    Case 3, 4
                        rateMult = -2 / 3
                    Case 5, 6
                        rateMult = -1 / 3
                    Case 7, 8
                        rateMult = 0
                    Case 9, 10
                        rateMult = 1 / 3
                    Case 11, 12
                        rateMult = 2 / 3
                    Case 13, 14
                        rateMult = 1
                    Case 15
                        rateMult = 2
                    Case 16
                        rateMult = -2
                End Select

                For Each OpenPosition As IBTOpenPosition In OpenPositions
                    IBTP = OpenPosition

                    ' A fresh row is created for each position in each scenario, keyed by scenario
                    ' number and the position's reference order.
                    SpanDataRow = SPANSRows.NewSPANRow(c1, CType(IBTP, CBTPosition).ReferenceOrder)
                    SpanDataRow.RangeMultiplier = rateMult
                    SpanDataRow.UseFixedMargin = UseFixedMargin
                    SpanDataRow.MarginPercent = MarginPercent
                    SpanDataRow.UnderlyingBasis = UnderlyingBasis

                    ' Valuation inputs are built once per position on its first successful
                    ' scenario and reused for later ones. The same option quote object is
                    ' re-pointed by overrides each time.
                    If DictionaryPriceAtExpiry.ContainsKey(IBTP) Then
                        PriceAtExpiry = DictionaryPriceAtExpiry(IBTP)
                    Else
                        Volatility = 0
                        ' For a closing trade, the quantity is what remains of the position being
                        ' closed. A position of 10 closed by 4 leaves 6, and one closed by 12
                        ' gives −2, which is clamped to 0.
                        If IBTP.isOpen Then
                            Quantity = IBTP.Quantity
                            PositionAt = OpenPosition
                        Else
                            PositionAt = CType(IBTP, CBTPosition).PositionBeingClosed
                            Quantity = PositionAt.Quantity - IBTP.Quantity
                        End If
                        If Quantity < 0 Then
                            Quantity = 0
                        End If

                        PriceAtExpiry = New PositionValuation
                        ' This branch prices at UnderlyingBasis with no option quote and zero
                        ' volatility, so every scenario for it uses the scenario price directly.
                        If IBTP.isSpot Or (IBTP.isOpen And IBTP.isSell Or IBTP.isClose And IBTP.isBuy) And UseFixedMargin Then
                            If Not IBTP.isSpot Then
                                Volatility = 0
                                CurrentPrice = UnderlyingBasis
                            Else
                                CurrentPrice = UnderlyingBasis
                            End If
                        Else
                            ForwardRate = 0
                            OptionVolatility = 0
                            DomesticInterest = 0
                            ForeignInterest = 0
                            Dim IsCall As Boolean = IBTP.isCall ' Option type: true=call, false=put
                            ' The quote side is the one the position would trade out at: Ask for a
                            ' sold position and Bid for a bought one.
                            If PositionAt.isSell Then
                                PriceType = PriceValueTypes.Ask
                            Else
                                PriceType = PriceValueTypes.Bid
                            End If
                            CO = CType(PositionAt, CBTOpenPosition).OptionQuote
                            ' A separate quote copies type, expiry and strike, so the overrides
                            ' below change only this copy and not the position's own quote.
                            PriceAtExpiry.OptionQuote = New COptionQuote(CP, Nothing)
                            PriceAtExpiry.OptionQuote.OptionType = CO.OptionType
                            PriceAtExpiry.OptionQuote.ExpirationDate = CO.ExpirationDate
                            PriceAtExpiry.OptionQuote.StrikePrice = CO.StrikePrice
                            PriceAtExpiry.OptionQuote.CalculateAllPriceTypes = False

                            Try
                                CurrentPrice = CO.PriceData(PriceValueTypes.HighestBuyHighestSell)

                                CType(PriceAtExpiry.OptionQuote, COptionQuote).OverrideDateOfOption = CO.DateOfOption

                                ForwardRate = CO.ForwardRate(PriceType)

                                OptionVolatility = CType(CO, COptionQuote).VolatilityUsed(PriceType)

                                OptionsDepth = CType(CO, COptionQuote).OptionDepth(PriceType)

                                ' Interest rates come from the first depth entry only and stay 0
                                ' when depth is missing or empty.
                                If OptionsDepth IsNot Nothing Then
                                    If OptionsDepth.Count > 0 Then
                                        InterestData = OptionsDepth(0)
                                        If InterestData IsNot Nothing Then
                                            DomesticInterest = InterestData.interestRates.Domestic
                                            ForeignInterest = InterestData.interestRates.Foreign
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                ' Reading the status may itself fail, so that failure is folded
                                ' into the message instead of masking the original error.
                                Try
                                    StatusText = CO.Status().ToString()
                                Catch ex2 As Exception
                                    StatusText = "Unable to read Status: " + ex2.ToString
                                End Try

                                Dim ErrorMessage As String = "Unable to set Price at Expiry for computation " + StatusText + ", error message details below."

                                SpanDataRow.Exception = New Exception(ErrorMessage, ex)
                                CType(m_btl, CBridgeTrader).WriteToLog(ErrorMessage, ex, ElsymLogger.LogLevel.Error)
                            End Try

                            ' On failure the error row is stored and the position is skipped. No
                            ' dictionary entry is added, so the next scenario tries again and
                            ' records another error row.
                            If SpanDataRow.Exception IsNot Nothing Then
                                SPANSRows.AddScenarioRow(SpanDataRow)
                                Continue For
                            End If

                            ' A configured override is a percent (12 becomes 0.12). Otherwise the
                            ' quote's own volatility is used.
                            Volatility = ConfiguredVolatility
                            If Volatility > Double.MinValue Then
                                Volatility /= 100
                            Else
                                Volatility = OptionVolatility
                            End If

                            ' The option is repriced at the current underlying with the gathered
                            ' rates and volatility, which gives the base price that scenario
                            ' prices are compared against.
                            CType(PriceAtExpiry.OptionQuote, COptionQuote).OverrideUnderlyingValue = UnderlyingBasis
                            CType(PriceAtExpiry.OptionQuote, COptionQuote).OverrideDomesticInterest = DomesticInterest
                            CType(PriceAtExpiry.OptionQuote, COptionQuote).OverrideForeignInterest = ForeignInterest
                            CType(PriceAtExpiry.OptionQuote, COptionQuote).OverrideForwardRate = ForwardRate
                            CType(PriceAtExpiry.OptionQuote, COptionQuote).OverrideVolatility = Volatility
                            CurrentPrice = PriceAtExpiry.OptionQuote.PriceData(PriceValueTypes.HighestBuyHighestSell)

                            PriceAtExpiry.DomesticInterest = DomesticInterest
                            PriceAtExpiry.ForeignInterest = ForeignInterest

                            ' Days to expiry are clamped to 7–90. For example, 15 days with a scan
                            ' of 0.33, volatility 0.08 and a minimum of 10 gives sqrt(30/15) ×
                            ' 0.33 × max(0.08, 0.10) ≈ 0.0467.
                            DaysToExpiry = Math.Min(Math.Max(CO.DaysToExpire, 7), 90)
                            PriceAtExpiry.VolatilityShift = Math.Sqrt(30.0# / DaysToExpiry) * VolatilityScan * Math.Max(Volatility, MinimumVolatility / 100.0#)
                        End If

                        PriceAtExpiry.BaseVolatility = Volatility
                        PriceAtExpiry.BasePrice = modBridgeTraderHelper.Round(CurrentPrice, 6)
                        PriceAtExpiry.Quantity = Quantity
                        PriceAtExpiry.Position = PositionAt
                        DictionaryPriceAtExpiry.Add(IBTP, PriceAtExpiry)
                    End If

                    ' An existing result for this position and scenario ends the work for it, and
                    ' the new row is not added.
                    ScenarioResult = ScenarioResults(IBTP, c1)
                    If ScenarioResult.HasValue Then Continue For

                    ' The price move is UnderlyingBasis × MarginPercent × rateMult. With basis
                    ' 1.2, margin 0.05 and rateMult −1/3, the scenario price is 1.2 − 0.02 = 1.18.
                    ScenarioPrice = UnderlyingBasis * MarginPercent
                    ScenarioPrice = modBridgeTraderHelper.Round(UnderlyingBasis + ScenarioPrice * rateMult, 12)
                    ScenarioVolatility = PriceAtExpiry.BaseVolatility

                    ' Only options get a volatility shift, and only in scenarios 1–14. Odd
                    ' scenarios raise volatility and even ones lower it.
                    If c1 < 15 Then
                        If IBTP.isOption Then
                            If c1 Mod 2 = 1 Then
                                ScenarioVolatility += PriceAtExpiry.VolatilityShift
                            Else
                                ScenarioVolatility -= PriceAtExpiry.VolatilityShift
                            End If
                        End If
                    End If

                    ' The floor keeps volatility positive when a downward shift would reach zero
                    ' or below.
                    If ScenarioVolatility <= 0 Then
                        ScenarioVolatility = 0.00001
                    End If

                    ' For option-priced positions, both underlying and forward are set to the
                    ' scenario price before repricing. The other positions take the scenario price
                    ' as their value.
                    If Not IBTP.isSpot AndAlso PriceAtExpiry.OptionQuote IsNot Nothing Then
                        CType(PriceAtExpiry.OptionQuote, COptionQuote).OverrideUnderlyingValue = ScenarioPrice
                        CType(PriceAtExpiry.OptionQuote, COptionQuote).OverrideForwardRate = ScenarioPrice
                        CType(PriceAtExpiry.OptionQuote, COptionQuote).OverrideVolatility = ScenarioVolatility
                        ScenarioOptionPrice = PriceAtExpiry.OptionQuote.PriceData(PriceValueTypes.HighestBuyHighestSell)
                    Else
                        ScenarioOptionPrice = ScenarioPrice
                    End If

                    ScenarioOptionPrice = modBridgeTraderHelper.Round(ScenarioOptionPrice, 6)
                    ' Profit or loss comes from the position's price change between base and
                    ' scenario prices, scaled by contract multiplier and quantity through
                    ' CBTOpenPosition's indexer.
                    ScenarioResult = CType(PriceAtExpiry.Position, CBTOpenPosition)(CType(PriceAtExpiry.Position, CBTPosition).GetPriceChange(PriceAtExpiry.BasePrice, ScenarioOptionPrice), Scenario.ContractMultiplier, PriceAtExpiry.Quantity)

                    ' Results for the two ±2 scenarios count at 35% of their full value.
                    If c1 = 15 Or c1 = 16 Then
                        ScenarioResult = ScenarioResult * 0.35
                    End If

                    ScenarioResults(IBTP, c1) = ScenarioResult

                    SpanDataRow.DomesticInterest = PriceAtExpiry.DomesticInterest
                    SpanDataRow.ForeignInterest = PriceAtExpiry.ForeignInterest
                    SpanDataRow.BaseVolatility = PriceAtExpiry.BaseVolatility
                    SpanDataRow.RangeValue = ScenarioPrice
                    SpanDataRow.ScenarioVolatility = ScenarioVolatility
                    SpanDataRow.OrderProfitLoss = ScenarioResult.GetValueOrDefault

                    ' For bought positions with a positive strike, the result is also kept as the
                    ' long option impact.
                    If IBTP.Strike > 0 Then
                        If IBTP.isBuy Then
                            SpanDataRow.OrderLongOptionImpact = ScenarioResult.GetValueOrDefault
                        End If
                    End If

                    SPANSRows.AddScenarioRow(SpanDataRow)
                Next

                ' LowestScenarioIndex 0 means no scenario has been recorded yet. After that, a
                ' scenario replaces the stored one only when its book total is lower, so
                ' MarginValue ends as the worst total.
                MarginValue3 = SPANSRows.GetScenarioBookValue(c1)

                If SPANSRows.LowestScenarioIndex = 0 Or SPANSRows.MarginValue > MarginValue3 Then
                    SPANSRows.MarginValue = MarginValue3
                    SPANSRows.LowestScenarioIndex = c1
                End If

                c1 += 1

            End While

            If Not NoPositions Then
                ' Only losses count. A worst total of −1234.567 rounds to −1234.57 at 2 currency
                ' decimals and is returned as 1234.57, while a positive total returns 0.
                Dim LowestValue As Double = Math.Min(0, SPANSRows.MarginValue)
                Container = OpenPositionsContainer
                If Container IsNot Nothing Then
                    Currency = Container.Currency
                Else
                    Currency = m_btl.BaseCurrency
                End If
                Result = modBridgeTraderHelper.Round(LowestValue, CType(m_btl, CBridgeTrader).GetCurrencyDecimals(Currency))
                If Result > 0 Then
                    Result = 0
                End If
                Result *= -1
            Else
                ' With no long or short quantity, the scenario results are discarded and the
                ' method returns 0 without raising OnMarginCalculated.
                SPANSRows.MarginValue = 0
                Return Result
            End If

        ElseIf MarginCalculationMethod = MarginCalcStyle.NFA Then

            ' MarginPercent is still in percent here. For example, 3 lots × 1.1 × multiplier 1 ×
            ' 100000 × 2/100 gives 6600, plus the fixed margin amount.
            Result = (Scenario.LongQuantity + Scenario.ShortQuantity) * UnderlyingBasis * Scenario.ContractMultiplier * LotSize * (MarginPercent / 100) + Scenario.FixedMarginAmount
            NFARow = SPANSRows.NewNFARow()
            NFARow.MarginPercent = MarginPercent
            SPANSRows.MarginValue = Result
            SPANSRows.AddScenarioRow(NFARow)

        End If

        ' This is also reached when the method is neither 0 nor NFA, in which case the result is 0
        ' and the collection holds no rows.
        OnMarginCalculated(SPANSRows)
        Return Result

    End Function
#End Region


#End Region

#End Region

End Class 'CBTAccount
