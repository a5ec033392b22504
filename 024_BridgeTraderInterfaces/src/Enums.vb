Namespace BridgeTraderInterfaces
    ''' <summary>
    ''' Unknown and ptEstimated are -1, so an unassigned field reads 0, which is Market, not
    ''' Unknown. Each value carries several aliases, and ToString yields only one of them.
    ''' </summary>
    Public Enum BridgeTraderOrderType
        Unknown = -1 : ptEstimated = -1
        Market = 0 : MKT = 0 : BridgeTraderMarketOrder = 0 : BTO_MARKET_OR_BETTER = 0 : MarketOrBreak = 0 : otMarket = 0 : boMarket = 0 : A = 0 : ptMarketAtOpen = 0 : FIX = 0 : Cash = 0 : BT_ORDER_Single_Quote = 0
        Limit = 1 : LMT = 1 : BridgeTraderLimitOrder = 1 : LimitEntry = 1 : boLimit = 1 : btLimitOrder = 1 : btlOrderLimitMarket = 1 : TakeProfit = 1
        [Stop] = 2 : STP = 2 : StopEntry = 2 : StopLoss = 2 : boStop = 2 : MarketDuty = 2 : StopLimit = 2 : PeggedToMidrate = 2
        Exercise = 3 : LimitId = 3 : boExercise = 3 : excercise = 3 : PositionClose = 3
        ''' <summary>
        ''' OneCancelsOther (4) and CloseBy (5) each have a single name.
        ''' </summary>
        OneCancelsOther = 4
        CloseBy = 5
    End Enum
    ''' <summary>
    ''' Unknown and its aliases are -1. A field never assigned holds 0, which is Day.
    ''' </summary>
    Public Enum BridgeTraderTimeInForce
        Unknown = -1 : NotSet = -1 : NA = -1 : None = -1 : btlOrderTIFNone = -1
        Day = 0 : BTTIF_DAY = 0 : BT_TIME_IN_FORCE_Day = 0 : tifDay = 0 : Market = 0 : ExerciseMarket = 0 : GoodTillCancel = 0 : GFD = 0
        Good = 1 : GTC = 1 : GTCTimeInForce = 1 : GoodTilCancel = 1 : GoodUntilCancel = 1 : btGTC = 1 : tifGTC = 1 : tifGoodUntilCancel = 1 : BridgeTraderGoodTillCanceled = 1
        ImmediateOrCancel = 2 : EndOfDay = 2 : tifGoodDay = 2 : GoodForDay = 2 : GoodForSession = 2 : DayTimeInForce = 2 : BridgeTraderDayOrder = 2
        FillOrKill = 3 : GoodToWeek = 3 : tifGoodWeek = 3 : GoodTillDate = 3
    End Enum
    ''' <summary>
    ''' American (3) and European (4) share the numbering with Call (0), Put (1) and NA (2).
    ''' </summary>
    Public Enum BridgeTraderOptionType
        [Call] = 0 : BTOTP_CALL = 0 : BT_CALL = 0 : BridgeTraderCallOption = 0 : BridgeTraderOptionTypeCall = 0 : Call_ = 0 : OT_CALL = 0 : bdeOptionCall = 0 : btOption_Call = 0 : optCall = 0
        Put = 1 : BT_PUT = 1 : BT_PUT_OPTION = 1 : BridgeTraderOptionTypePut = 1 : BridgeTraderPutOption = 1 : OT_PUT = 1 : bdeOptionPut = 1 : btOption_Put = 1
        NA = 2 : BT_SWAP = 2 : otSpot = 2
        American = 3
        European = 4
    End Enum
    ''' <summary>
    ''' Numbering starts at 1 and skips 8, so 0 and 8 match no member and Enum.IsDefined returns
    ''' False for them.
    ''' </summary>
    Public Enum BridgeTraderPositionType
        CLPHedgeBuy = 1
        CFXStraightBuy = 2
        CFXStraightSell = 3
        CFXSwapBuy = 4
        CFXSwapSell = 5
        FXCStraightSell = 6
        FXCSwapBuy = 7
        FXCSell = 9
        FXCBuy = 10
        FXCDMABuy = 11
        FXCDMASell = 12
    End Enum
    ''' <summary>
    ''' Values 0, 8 and 10 are not defined.
    ''' </summary>
    Public Enum BridgeTraderPositionExt
        Market = 1
        Buylimit = 2
        Buylimit_Endday = 3
        Buystop = 4
        Buystop_Endday = 5
        Buylimit_Goodtoweek = 6
        Buystop_Goodtoweek = 7
        CashGoodUntilCancel = 9
        CashEndDay = 11
        CashGoodtoWeek = 12
    End Enum
    ''' <summary>
    ''' Numbering starts at 1, so a field holding 0 names no person type.
    ''' </summary>
    Public Enum BridgeTraderPersonTypes
        Customer = 1 : ptCustomer = 1 : BridgeTraderPersonCustomer = 1 : PersonTypeCustomer = 1 : Trader = 1 : btPersonTrader = 1 : btlPersonTrader = 1
        User = 2 : MIBEVANUser = 2 : Office = 2 : BridgeTraderPersonTypesOFFICE_ADMINISTRATOR = 2
        IRUser = 3 : btlPersonAdvisor = 3
        OfficeEmployee = 4 : ptOfficeEmployee = 4
        MIB = 5 : AdminEmployee = 5 : ptAdminEmployee = 5
        Division = 6
        Admin = 7 : BTPERSON_HOUSE = 7
        BridgeTraderPersonTypesDEALER = 8
        BridgeTraderPersonTypesDEVELOPER = 9
    End Enum
    ''' <summary>
    ''' None (0) is the default. IBTAccount.ClosedCancelledPositions takes this enum as
    ''' DateCoverage.
    ''' </summary>
    Public Enum BridgeTraderReportCoverages
        None = 0
        btlReportCoverageDaily = 1 : DTD = 1 : DayToDate = 1 : SpecificDate = 1 : Stopped = 1
        btlReportCoverageMonthly = 2 : MTD = 2 : MonthToDate = 2 : Managed = 2
        btlReportCoverageYearly = 3 : YTD = 3 : YearToDate = 3
        btlReportCoverageCurrent = 4 : Completed = 4 : InceptionToDate = 4 : ITD = 4
        Immediate = 5
        AllNewerThanDate = 6
        AllOlderThanDate = 7
        BridgeTraderReportCoveragesCustomer = 8
    End Enum
    Public Enum BridgeTraderReportFormats
        Xml = 0
    End Enum
    ''' <summary>
    ''' bttMatch and bttTrades are 0, the same member as Spot. IBTAccount.CustomSummaries takes this
    ''' enum as txnType.
    ''' </summary>
    Public Enum BridgeTraderTxnTypes
        Spot = 0 : LPTxnTypeSpot = 0 : SpotMode = 0 : btTxnCash = 0
        [Option] = 1 : BT_TXN_FX_OPTION = 1 : BridgeTraderTxn_Option = 1 : OptionsMode = 1 : btTxnOptions = 1
        bttMatch = 0
        bttTrades = 0
    End Enum
    ''' <summary>
    ''' Pending is 0, the value of an unassigned field.
    ''' </summary>
    Public Enum BridgeTraderProcessIndicator
        Pending = 0
        Filled = 1
        Cancelled = 2
        UnmatchedCash = 3 : UNMATCHED_CASH = 3 : UnmatchedInvoice = 3
        CanNotBeCancelledAlreadyFilled = 4
        CannotCreateUnmatchedCashOrder = 5
    End Enum
    ''' <summary>
    ''' Success is 1 and the other codes are 2, 58, 77 and 85. A zero value is no defined code and
    ''' does not equal Success.
    ''' </summary>
    Public Enum BridgeTraderSuccessCodeIndicator
        Success = 1
        InvalidOrderPrice = 2
        MinimunTickSizeUpdate = 58
        UserAccountDisabledTrading = 77
        TradingOff = 85
    End Enum
    ''' <summary>
    ''' CustomSummaries takes a Nullable of this enum and of BridgeTraderOptionType, so Nothing can
    ''' be passed for either.
    ''' </summary>
    Public Enum BridgeTraderBookType
        ABook = 0 : btbtA = 0
        BBook = 1 : btbtB = 1
    End Enum
    Public Enum BridgeTraderTraderTypes
        futuresTrader = 0
        CashTrader = 1 : CASH = 1 : BridgeTraderTraderTypesCashTrader = 1
    End Enum
    Public Enum BridgeTraderErrorCodes
        AuthenticationFailed = 0
        InternalServerError = 1
    End Enum
    Public Enum BridgeTraderServerEvents
        Reconnected = 0
        lpSessionExpired = 1
    End Enum
    Public Enum BridgeTraderAppVersionType
        lpTxnVersNative = 0
    End Enum
    Public Enum BridgeTraderActivitySuccess
        asSuccess = 1
    End Enum
    Public Enum BridgeTraderCommissionType
        [Default] = 0
    End Enum
    Public Enum OptionStrategies
        Vanilla = 0 : BTOST_NONE = 0
        KnockOut = 1 : KnockOutOption = 1 : OPTST_KNOCK_OUT = 1 : netKnockOutOption = 1
    End Enum
    Public Enum QuoteStatus
        Dealable = 0
        qsNoPriceAvailableForSymbol = 1
    End Enum
    ''' <summary>
    ''' Normal is 0, the value of an unassigned field.
    ''' </summary>
    Public Enum accountType
        Normal = 0
        Firm = 1
        LimitOrderOnly = 2
        NoTrading = 3
        Report = 4
    End Enum
End Namespace
