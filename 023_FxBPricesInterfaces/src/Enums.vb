Namespace FxBPricesInterfaces
    ''' <summary>
    ''' Each line groups aliases of one integer, so Bid, BidPrice and Buy are the same member at run
    ''' time. A Select Case over these values matches the first Case listed for that number, and
    ''' ToString or GetName yields only one of the names.
    ''' </summary>
    Public Enum PriceValueTypes
        Bid = 0 : BidPrice = 0 : BidValue = 0 : BIDPRICEVALUE = 0 : ValueBid = 0 : ValueIndex_BID = 0 : REAL_BID = 0 : RequestedPriceBidType = 0 : fxBid = 0 : fxbspvtBid = 0 : iBidPrice = 0 : pvBid = 0 : pvtBid = 0 : ltPriceValueBid = 0 : PriceValueBidAdvisory = 0 : pvtShortDateRateBid = 0 : Buy = 0 : BuyPrice = 0
        ''' <summary>
        ''' Offer, Sell and Ask are all 1 here.
        ''' </summary>
        Ask = 1 : AskPrice = 1 : AskValue = 1 : Offer = 1 : OFFEREDPRICEVALUE = 1 : ValueAsk = 1 : ValueIndex_ASK = 1 : REAL_ASK = 1 : RequestedPriceaskType = 1 : iAskPrice = 1 : pvAsk = 1 : fxbspvtAsk = 1 : pvtOffer = 1 : PriceValueOfferAdvisory = 1 : pvtShortDateRateAsk = 1 : Sell = 1 : SellPrice = 1
        Mid = 2 : MidPrice = 2 : Midpoint = 2 : fxMid = 2 : pvtMid = 2 : pxMid = 2 : EBSMidPrice = 2
        Last = 3 : LastPrice = 3 : PricevalueLast = 3 : RequestedPriceLastType = 3
        High = 4 : HighPrice = 4 : EBSHighPrice = 4 : RequestedPriceHighType = 4
        Low = 5 : LowPrice = 5 : EBSLowPrice = 5 : PriceDataValues_LOW = 5 : RequestedPriceLowType = 5
        Open = 6 : OpenPrice = 6 : RequestedPriceOpenType = 6 : OpenExchangeRate = 6
        Close = 7
        ''' <summary>
        ''' From Theoretical onward, each value has its own explicit number, up to 30. A new member
        ''' needs an unused number, because reusing one makes it an alias of the existing member.
        ''' </summary>
        Theoretical = 8 : TheoPrice = 8
        AskReference = 9
        BidReference = 10
        HighestBuyHighestSell = 11
        kerb = 12
        spotref = 13
        marginterm = 14
        quantity = 15
        deltapc_bid = 16
        commitable = 17
        indicative = 18
        commitableSite = 19
        indicativeSite = 20
        Delta = 21
        Vega = 22
        Volatility = 23
        Premium = 24
        PV01 = 25
        Other = 26
        call_put = 27
        cash_premiumAdjustedDelta = 28
        fxvDateOpened = 29
        offer_volatility = 30
    End Enum
    ''' <summary>
    ''' fxbCall is 0, so a field of this type that is never assigned reads as a call. The explicit
    ''' "no type" member is fxbNone, at 3.
    ''' </summary>
    Public Enum fxbOptionType
        fxbCall = 0 : [Call] = 0 : CALL_VANILLA = 0 : CallOption = 0 : Call_Option = 0 : Call_Type = 0 : Fxb_call = 0 : FxbotSWAP = 0 : OPTION_CALL = 0 : call_ = 0 : dloCall = 0 : fxOptCall = 0 : fxbCallOption = 0 : fxbOptionCall = 0 : fxbOptionTypeCall = 0 : fxboCall = 0 : fxoCall = 0 : optionCall = 0 : otCall = 0 : fxbo_Call = 0 : fxbVanilla = 0 : fxbOptionVanilla = 0 : OT_PUTCALL = 0
        fxbPut = 1 : Put = 1 : PUT_VANILLA = 1 : PutOption = 1 : Put_Type = 1 : Restituisci_Put = 1 : Fxb_put = 1 : FxbotPUT = 1 : fxOptPut = 1 : fxbOptionPut = 1 : fxbOptionTypePut = 1 : fxboPut = 1 : fxoPut = 1 : optionPut = 1 : otPut = 1
        ''' <summary>
        ''' Straddle is an alias of fxbAnyType (2), not a separate member.
        ''' </summary>
        fxbAnyType = 2 : Straddle = 2
        fxbNone = 3
    End Enum
    ''' <summary>
    ''' IOptionQuote.GreekData and GreekDataRaw take a member of this enum to pick the figure they
    ''' return. Values 0 to 5 carry aliases, and Strike (6) to gvDeltaNoSpot (11) have one name
    ''' each.
    ''' </summary>
    Public Enum GreekValueTypes
        Delta = 0 : Delta00 = 0 : gtvDelta = 0 : FxBPricesFacadeQuoteDELTA = 0
        Gamma = 1 : Gamma01 = 1 : gtvGamma = 1 : FxBPricesFacadeQuoteGAMMA = 1
        Theta = 2 : gtvTheta = 2 : FxBPricesFacadeQuoteTHETA = 2
        Vega = 3 : gtvVega = 3 : FxBPricesFacadeQuoteVEGA = 3
        Rho = 4 : gtvRho = 4 : FxBPricesFacadeQuoteRHO = 4
        Psi = 5 : gtvPsi = 5 : FxBPricesFacadeQuotePSI = 5
        Strike = 6
        Premium = 7
        gvkDeltaStrike = 8
        DeltaPercent = 9
        GammaPercent = 10
        gvDeltaNoSpot = 11
    End Enum
    ''' <summary>
    ''' IOptionQuote.OptionCalcData selects its figure by this enum. The six names for 5, from
    ''' Volatility to CALCUNBIDVOL, are one member.
    ''' </summary>
    Public Enum OptionCalcValueTypes
        Deltamax = 0
        Deltaprice = 1
        Gammamax = 2
        ThetaVega = 3
        PercentDelta = 4
        Volatility = 5 : fxOptCalcVol = 5 : ocvImpliedVolatility = 5 : optvtVolPercent = 5 : FXBPricesFacadeVolPercentage = 5 : CALCUNBIDVOL = 5
        FlatVolATM = 6 : EquivATM = 6 : octVolatilityAtm = 6
        BinaryOptionProbability = 7 : FXBPricesFacadeProbPercentage = 7
        FXBPricesFacadeSkewPercentage = 8
        IN_MONEY_PERCENT = 9
        OUT_MONEY_PERCENT = 10
    End Enum
    ''' <summary>
    ''' This enum is passed to CalcData on both IPrices and IOptionQuote. Change, NetChange and
    ''' FXBPricesFacadeNET_CHANGE are the same value, 0.
    ''' </summary>
    Public Enum CalcValueTypes
        Change = 0 : NetChange = 0 : FXBPricesFacadeNET_CHANGE = 0
        ChangePercent = 1 : PercentChange = 1 : FXBPricesFacadeNET_CHANGED_PRECENTAGE = 1
        HighLowMid = 2 : HighLowMidPrice = 2 : FXBPricesFacadeQuoteQuoteLOWHIGHMID = 2
        HighLowRange = 3 : PricedRange = 3 : FXBPricesFacadeRANGE_CHANGE = 3
        Spread = 4 : FXBPricesFacadeQuoteQuoteBIDASKSPREAD = 4
    End Enum
    ''' <summary>
    ''' None (0) is the value of an unassigned field. Value 8 is skipped, so CType(8,
    ''' PriceDataStatus) gives a value with no name, and Enum.IsDefined returns False for it.
    ''' </summary>
    Public Enum PriceDataStatus
        None = 0 : PriceDataStatusNone = 0
        Active = 1 : PriceDataStatusLive = 1 : Tradeable = 1 : PriceStatusGreen = 1 : Good = 1 : Valid = 1 : stValid = 1
        Closed = 2 : Invalid = 2 : NoData = 2 : pdsNoData = 2
        Out_of_hours = 3 : PriceStatusGray = 3 : Indicative = 3
        OK = 4 : Aggregated = 4
        Value = 5
        Retrieved = 6
        DataError = 7
        CannotGetPriceStrikeInfo = 9
        CannotGetPriceTenorInfo = 10
    End Enum
    ''' <summary>
    ''' ICompanySettings.GetSAMData and setSAMData take this enum to choose which Double to read or
    ''' write, numbered 0 to 16 without gaps.
    ''' </summary>
    Public Enum SAMDataValues
        sdField0 = 0
        sdField1 = 1
        sdNBQuotes = 2
        sdFullDepth = 3
        sdFixMessageSequenceNumber = 4
        ContractSize = 5 : SAMDataVContractSize = 5
        ContractMultiplier = 6
        LotSize = 7 : fxbsamLotSize = 7
        PointValue = 8
        RateBuy = 9
        LongCharge = 10 : SAMDataVPositionInterestLong = 10
        ShortCharge = 11 : SAMDataVPositionInterestShort = 11
        UnderlyingBasisMargin = 12 : SAMDataVMarginPercent = 12
        SAM_MinStopDistance = 13
        SAM_STOPLIMIT = 14
        ltPrefSAMLotRatio = 15
        samdata_AutoFillSAM = 16
    End Enum
    ''' <summary>
    ''' IPricesSettings.SettingsData is indexed by this enum. Values run 0 to 32, skip 33 to 37, and
    ''' resume at 38, so those five integers have no member.
    ''' </summary>
    Public Enum SettingValueTypes
        VolatilityPercent = 0 : ATMVolatility = 0 : AT_THE_MONEY = 0 : sivStrike = 0 : svtPriceVolatility = 0
        MinimumSpread = 1 : MINIMUM_SPREAD = 1 : sivMinSpread = 1
        StrikeIncrement = 2 : STRIKE_INCREMENT = 2 : STStrikeIncrement = 2 : sivStrikeIncrement = 2 : svtStrikeIncrement = 2
        MinimumStrike = 3
        MaximumStrike = 4
        BaseStrike = 5 : CRUX = 5 : STCrux = 5 : sivCrux = 5 : SettingDataValues_DEFAULTSTRIKE = 5
        AskStrike = 6
        BidStrike = 7
        BankBidAskSpread = 8 : STSpread = 8 : sivSpread = 8 : svtPriceSpread = 8
        BasisSwap = 9
        CurrencyMultiplier = 10
        CurrencyNotional = 11
        DeliveryHour = 12
        DeltaVolatility = 13 : SLOPE_LOWER = 13 : STSlopeLower = 13 : sivSlopeLower = 13
        HolidayDeliveryDayAdjustment = 14
        NoVolatilityPrice = 15
        OptionExpirationDayAdjustment = 16
        OptionExpirationHour = 17
        OptionExpirationRounder = 18
        OptionExpirationSecond = 19
        VegaIncrement = 20
        ''' <summary>
        ''' VcA1, VcA9 and VcB1 share their values with the curve and slope aliases. Passing either
        ''' name to SettingsData therefore passes the same argument.
        ''' </summary>
        VcA1 = 21 : CURVE_LOWER = 21 : STCurveLower = 21 : sivCurveLower = 21
        VcA9 = 22 : SLOPE_UPPER = 22 : STSlopeUpper = 22 : sivSlopeUpper = 22
        VcB1 = 23 : CURVE_UPPER = 23 : STCurveUpper = 23 : sivCurveUpper = 23
        VcBase = 24
        Enabled = 25
        Expired = 26
        Halted = 27
        Locked = 28
        Suspended = 29
        Withdrawn = 30
        heDefaultMonthlySetting = 31
        heUseLatestEntryDate = 32
        DOM_INTEREST = 38 : STDomesticInterest = 38 : sivDomesticInterest = 38
        FOR_INTEREST = 39 : STForeignInterest = 39 : sivForeignInterest = 39
        STAnalytics = 40 : sivVolatility = 40
        SvtModel = 41
        SvtPricesSettings = 42
        SpotIncrement = 43
        svtMaxSize = 44
        svtMinSize = 45
        svtSizeIncrement = 46
    End Enum
    ''' <summary>
    ''' Values 2 and 11 are unused. None (0) and unknown (1) are two distinct members.
    ''' IPricesSettings.MinimumStrike and MaximumStrike take this enum.
    ''' </summary>
    Public Enum FeedTypes
        None = 0
        unknown = 1
        FeedType_BTLP = 3
        FeedType_FxBPrices = 4
        FeedType_Main = 5
        FeedType_Moni = 6
        FeedType_News = 7
        FeedType_Rulx = 8
        FeedType_TWSProvider = 9
        Generated = 10
        aggregated_bidoffer = 12
        aggregated_midpoint = 13
        asDailyPAIRRate = 14
        asFixingRate = 15
        asIMMRate = 16
        barrier = 17
        core = 18
        frac_ind_bid = 19
        fxweb_bid = 20
        raw = 21
        siteRaw = 22
        trader = 23
        ulysses_whole_bidoffer = 24
        whole_ind_bid = 25
        whole_ind_bidoffer = 26
        OneTouch = 27
        DoubleNoTouch = 28
    End Enum
    ''' <summary>
    ''' ILPHedgeQuote.HedgeTradeType uses this enum. Its four names for 0 are the default of an
    ''' unassigned field.
    ''' </summary>
    Public Enum HedgeType
        None = 0 : HedgeTypeNone = 0 : NOT_USED = 0 : HedgeTypePrint = 0
        SIMPLE = 1 : Hedged = 1
        NET = 2
    End Enum
    ''' <summary>
    ''' Used by ExportOptions on ICompanyPrices and ICompanyPricesCollection. All is 0, so an unset
    ''' value means All, not None (1).
    ''' </summary>
    Public Enum ExportOptionValues
        All = 0
        None = 1
        PricesOnly = 2
        SettingsOnly = 3
    End Enum
    ''' <summary>
    ''' Set through the XMLFormat property that most interfaces here declare. ExcludeReadOnly is 0,
    ''' the unassigned default.
    ''' </summary>
    Public Enum FxBXMLFormat
        ExcludeReadOnly = 0
        IncludeReadOnly = 1
        strings = 2
    End Enum
    ''' <summary>
    ''' Used by IOptionQuoteRange.NoDataBehavior. LastData is the same member as UseLastKnownPrice.
    ''' </summary>
    Public Enum NoDataHandlingMode
        Undefined = 0
        UseLastKnownPrice = 1 : LastData = 1
    End Enum
    ''' <summary>
    ''' Numbering starts at 1, so a field of this type that is never assigned holds 0, which matches
    ''' no member.
    ''' </summary>
    Public Enum AggregateFeedType
        Average = 1
        BestOf = 2
    End Enum
    Public Enum PriceModifierTypes
        BidrebatePc = 0
        OfferRebatePc = 1
    End Enum
    ''' <summary>
    ''' Used by ISymbol.AssetType. FX is 0, so an unassigned symbol reads as FX.
    ''' </summary>
    Public Enum AssetTypes
        FX = 0
        CFD_Generic = 1
    End Enum
    Public Enum OptionContractStyle
        European = 0
        American = 1
    End Enum
    ''' <summary>
    ''' IRemotingClient.Connect takes one value of this enum and one of CompressionOptions. None is
    ''' 0 in both enums.
    ''' </summary>
    Public Enum SecurityOptions
        None = 0
        Encrypted = 1
    End Enum
    Public Enum CompressionOptions
        None = 0
        Compressed = 1
    End Enum
    ''' <summary>
    ''' Values are positions, not durations. For example, Minutes5 is 3 and Days1 is 7, so a value
    ''' cannot be used as a count of minutes.
    ''' </summary>
    Public Enum TimePeriods
        Ticks = 0
        Minutes1 = 1
        Minutes2 = 2
        Minutes5 = 3
        Minutes15 = 4
        Minutes30 = 5
        Minutes60 = 6
        Days1 = 7
        Months1 = 8
    End Enum
    ''' <summary>Status of the prices service, as PTApplication.OnStatusChanged reports it.</summary>
    Public Enum FxBStatusCodes
        Connected = 0
        Disconnected = 1
    End Enum
End Namespace
