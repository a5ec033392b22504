/*
 * Drives the margin calculator window: one header row for the underlying spot and four option
 * position rows. Each user event first updates the matching PositionViewModel. It then rebuilds
 * that row's strikes and prices the row through the calculator into its Last. Margin is recomputed
 * when quantities are positive. Setup must run before any handler, because it creates the order
 * placer, layout, type lists, symbols, tenors and the SAMValues array that the handlers read. The
 * header price is kept both as Last and as LastInteger, scaled by Factor, and assigning
 * LastInteger reprices every row. In unit-trade mode, quantity changes also adjust the header
 * direction and cap the header quantity.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using EvtaTro.Tools.MarginCalculator.Model.Data;
using EvtaTro.Tools.MarginCalculator.Model.Calculations;
using EvtaTro.Tools.Common.ViewModel;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Interfaces;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;

namespace EvtaTro.Tools.MarginCalculator.View.ViewModel
{
    public class MarginCalculatorViewModel : ViewModelBase
    {
        /// <summary>
        /// Property names passed to OnPropertyChanged so bound controls refresh.
        /// </summary>
        public const string LastProperty = "Last";
        public const string QuantityProperty = "Quantity";
        public const string MarginProperty = "Margin";
        public const string LayoutProperty = "Layout";
        public const string DoubleFormatProperty = "DoubleFormat";
        public const string BuySellProperty = "BuySell";
        public const string LastIncrementProperty = "LastIncrement";

        public const int MAX_QUANTITY = 9999;

        readonly SetupHelper m_SetupHelper;
        readonly IMarginCalculator m_Calculator;

        double m_Margin;
        string m_BaseCurrency;
        double m_Conversion;
        DoubleFormat m_DoubleFormat;
        /// <summary>
        /// Scale between the header price and its integer form: 100 when the price is above 10,
        /// otherwise 10000.
        /// </summary>
        double m_Factor;
        double m_LastInteger;
        double m_LastIncrement;
        bool m_UnitTrade;
        /// <summary>
        /// One entry per symbol, indexed by SelectedSymbol.Value when building calculator input.
        /// </summary>
        SAMValues[] m_SAMValues;

        MarginCalculatorLayout m_Layout;

        /// <summary>
        /// Fixed at four rows, matching the four rows CalculateMargin reads.
        /// </summary>
        readonly PositionViewModel[] m_PositionViewModels = new PositionViewModel[4];
        /// <summary>
        /// The header row; a null index in the handlers below always resolves to this model.
        /// </summary>
        PositionViewModel m_HeaderPositionViewModel = new PositionViewModel();

        bool m_IsBTTCashTrader;

        MarginCalculatorStyle m_Style;
        /// <summary>
        /// Created in Setup; the Quantity setter calls it, so Quantity must not be assigned before
        /// Setup has run.
        /// </summary>
        MarginCalculatorOrderPlacer m_OrderPlacer;



        public MarginCalculatorViewModel(IEvtaTroTraderService evtaTroTraderService,
                                         ILanguageService languageService,
                                         IStyleService styleService)
            : base(evtaTroTraderService, languageService)
        {
            // The style is created first because the MarginBorderColor getters read it.
            ResetStyle(styleService);

            m_Calculator = new Model.Calculations.MarginCalculator(evtaTroTraderService);
            m_SetupHelper = new SetupHelper(evtaTroTraderService, LanguageService);

            // Rows are created up front so indexed handlers and SetupTypes can use them before
            // symbols are loaded.
            for (int i = 0; i < m_PositionViewModels.Length; i++)
            {
                m_PositionViewModels[i] = new PositionViewModel();
            }
        }

        public double LastIncrement
        {
            get { return m_LastIncrement; }
            set
            {
                m_LastIncrement = value;
                OnPropertyChanged(LastIncrementProperty);
            }
        }

        /// <summary>
        /// Also derives the spin step as 1/Factor, e.g. 100 gives 0.01 and 10000 gives 0.0001.
        /// </summary>
        public double Factor
        {
            get { return m_Factor; }
            set
            {
                m_Factor = value;
                LastIncrement = 1 / m_Factor;
            }
        }

        public double Last
        {
            get { return m_HeaderPositionViewModel.Last; }
            private set
            {
                m_HeaderPositionViewModel.Last = value;
                OnPropertyChanged(LastProperty);
            }
        }

        public int Quantity
        {
            get { return m_HeaderPositionViewModel.Quantity; }
            private set
            {
                m_HeaderPositionViewModel.Quantity = value;
                OnPropertyChanged(QuantityProperty);

                // A null index tells the order placer that the header quantity changed.
                m_OrderPlacer.OnQuantityChanged(null, value);
            }
        }

        public XmlColor MarginBorderColor1
        {
            get { return m_Style.marginBorderColor1; }
        }

        public XmlColor MarginBorderColor2
        {
            get { return m_Style.marginBorderColor2; }
        }

        public double Margin
        {
            get { return m_Margin; }
            private set
            {
                m_Margin = value;
                OnPropertyChanged(MarginProperty);
            }
        }

        public PositionViewModel[] PositionViewModels
        {
            get { return m_PositionViewModels; }
        }

        public MarginCalculatorLayout Layout
        {
            get { return m_Layout; }
            private set
            {
                m_Layout = value;
                OnPropertyChanged(LayoutProperty);
            }
        }

        public DoubleFormat DoubleFormat
        {
            get { return m_DoubleFormat; }
            private set
            {
                m_DoubleFormat = value;
                OnPropertyChanged(DoubleFormatProperty);
            }
        }

        public BuySell BuySell
        {
            get { return m_HeaderPositionViewModel.BuySell; }
            private set
            {
                m_HeaderPositionViewModel.BuySell = value;
                OnPropertyChanged(BuySellProperty);
            }
        }

        /// <summary>
        /// Assigning this is what cascades: OnLastIntegerChanged re-derives Last and reprices every
        /// row.
        /// </summary>
        double LastInteger
        {
            get { return m_LastInteger; }
            set
            {
                m_LastInteger = value;
                OnLastIntegerChanged();
            }
        }

        /// <summary>
        /// Order matters: the order placer exists before ExecuteEnabled reads it. Unit-trade mode
        /// is known before the layout is built. Types exist before tenors so SetupStrikes finds a
        /// SelectedType. The SAMValues array is sized once symbols are loaded. Selecting the symbol
        /// comes last because it reads all of these. An exception is logged and leaves setup partly
        /// done.
        /// </summary>
        public void Setup()
        {
            try
            {
                m_EvtaTroTraderService.Login();

                SetupOrderPlacer();
                SetupExecuteEnabled();
                SetupWindowTitle();
                SetupUnitTradeAndBaseCurrency();
                SetupBTTTCashTraderDependentProperties();
                SetupLayout();
                SetupTypes();

                base.SetupSymbols();

                SetupTenors(SelectedSymbol, true);

                m_SAMValues = CreateSAMValuesArray(Symbols.Length);

                OnSymbolSelected(SelectedSymbol);
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(ex);
            }
        }

        public void ResetStyle(IStyleService styleService)
        {
            m_Style = styleService.CreateStyle<MarginCalculatorStyle>();
        }

        /// <summary>
        /// For a position row the premium is refreshed without margin, since the quantity step that
        /// follows handles margin; the header row only records its direction before that step.
        /// </summary>
        public void OnBuySellSelected(int? index = null, BuySell buySell = BuySell.Buy)
        {
            PositionViewModel model = GetPositionViewModelFor(index);
            model.BuySell = buySell;

            if (index.HasValue)
                UpdatePremium(index.Value, false);

            OnQuantityChanged(index, model.Quantity);
        }

        /// <summary>
        /// Stores the raw price, then rescales it, e.g. 1.2345 with factor 10000 gives about 12345,
        /// which flows back into Last and reprices the rows.
        /// </summary>
        public void OnHeaderLastChanged(double last)
        {
            m_HeaderPositionViewModel.Last = last;
            LastInteger = last * m_Factor;
        }

        /// <summary>
        /// A new symbol resets everything: header price and format, header quantity, row defaults,
        /// strikes and quantities. CalculateMargin is set false so each row's next quantity step
        /// skips its margin pass once. The tenor list is only relocalized, keeping the selections
        /// just made.
        /// </summary>
        public override void OnSymbolSelected(SymbolData symbol)
        {
            base.OnSymbolSelected(symbol);

            OnSymbolSelectedCore(symbol);

            Quantity = 0;

            UpdatePositionViewModels();

            foreach (PositionViewModel position in m_PositionViewModels)
            {
                position.SelectedStrike = 0;
                position.Quantity = 0;
                position.CalculateMargin = false;
            }

            Margin = 0;

            SetupTenors(symbol, false);
        }

        /// <summary>
        /// After new strikes and premium, the quantity step is re-run so the unit-trade buy and
        /// sell counts see the changed type.
        /// </summary>
        public void OnTypeSelected(int index, TypeData type)
        {
            m_PositionViewModels[index].SelectedType = type;
            SetupStrikesAndUpdatePremium(index);
            OnQuantityChanged(index, m_PositionViewModels[index].Quantity);
        }

        /// <summary>
        /// The premium refresh also recomputes margin when this row's quantity is positive.
        /// </summary>
        public void OnStrikeSelected(int index, double strike)
        {
            m_PositionViewModels[index].SelectedStrike = strike;
            UpdatePremium(index);
        }

        public void OnTenorSelected(int index, TenorData tenor)
        {
            m_PositionViewModels[index].SelectedTenor = tenor;
            SetupStrikesAndUpdatePremium(index);
        }

        public void OnTenorSelected(int index, DateTime dateTime)
        {
            // Looks for an existing tenor whose date matches the entered date.
            TenorData selectedTenor = GetTenorDataByValue(index, dateTime);
            // display the exact entered date even if it isn't in the generated element collection
            if (selectedTenor == null)
            {
                selectedTenor = new TenorData(LanguageService.FormatDate(dateTime, LanguageService.GetString("other.format.option.sheet.date.pattern")), dateTime);
            }

            OnTenorSelected(index, selectedTenor);
        }

        /// <summary>
        /// Used for the header as well: a null index stores the quantity on the header but
        /// refreshes the edit mode, strikes and premium of row 0. The edit mode is captured before
        /// SetTenorEditMode, because that mode depends on the new quantity. The premium is
        /// refreshed here only when the mode did not change. For the header the captured mode and
        /// the header's mode always match, so row 0 is always repriced.
        /// </summary>
        public void OnQuantityChanged(int? index = null, int quantity = 0)
        {
            PositionViewModel model = GetPositionViewModelFor(index);
            model.Quantity = quantity;

            LookUpDateEditMode tenorEditMode = model.TenorEditMode;
            SetTenorEditMode(index.GetValueOrDefault());
            SetupStrikes(index.GetValueOrDefault());
            if (tenorEditMode == model.TenorEditMode)
                UpdatePremium(index.GetValueOrDefault());

            OnQuantityChangedCore(index, quantity);
        }

        /// <summary>
        /// Each row's CalculateMargin is set false so the quantity step inside OnTypeSelected skips
        /// its margin pass. One margin calculation over the header and all rows runs at the end.
        /// HideWorking is in finally so the busy indicator clears even if a step throws.
        /// </summary>
        public void OnGetLivePricesClick()
        {
            try
            {
                ShowWorking();
                foreach (PositionViewModel position in m_PositionViewModels)
                {
                    position.CalculateMargin = false;
                }
                OnSymbolSelectedCore(SelectedSymbol);

                for (int i = 0; i < m_PositionViewModels.Length; i++)
                {
                    OnTypeSelected(i, m_PositionViewModels[i].SelectedType);
                }
                CalculateMargin(null);
            }
            finally
            {
                HideWorking();
            }
        }

        /// <summary>
        /// Unlike a symbol change, rows get CalculateMargin true, so the next quantity change
        /// computes margin at once.
        /// </summary>
        public void OnClearClick()
        {
            Quantity = 0;
            BuySell = BuySell.Buy;

            foreach (PositionViewModel position in m_PositionViewModels)
            {
                position.BuySell = BuySell.Buy;
                position.Quantity = 0;
                position.CalculateMargin = true;
            }

            Margin = 0;

            OnSymbolSelectedCore(SelectedSymbol);
            UpdatePositionViewModels();
        }

        /// <summary>
        /// Parameters are refreshed on each request so the placer sees the current symbol, rows and
        /// number format.
        /// </summary>
        protected override IOrderPlacer GetOrderPlacer()
        {
            m_OrderPlacer.SetupParameters(SelectedSymbol.Symbol, m_HeaderPositionViewModel, PositionViewModels, DoubleFormat);
            return m_OrderPlacer;
        }

        protected override void UpdateOnCultureChange()
        {
            base.UpdateOnCultureChange();

            SetupTenors(SelectedSymbol, false);
            SetupWindowTitle();
        }

        /// <summary>
        /// A configuration change can alter edit modes and strike lists, so every row is rebuilt
        /// and repriced.
        /// </summary>
        protected override void OnConfigurationEvent()
        {
            for (int i = 0; i < m_PositionViewModels.Length; i++)
            {
                SetTenorEditMode(i);
                SetupStrikesAndUpdatePremium(i);
            }
        }

        /// <summary>
        /// Uses a 1-based index: rows 1 and 3 take Tenors[0], rows 2 and 4 take Tenors[1], rows 1
        /// and 2 take Types[0] (Call), and rows 3 and 4 take Types[1] (Put). Each row therefore
        /// needs at least two tenors and two types.
        /// </summary>
        void UpdatePositionViewModels()
        {
            for (int index = 1; index <= PositionViewModels.Length; index++)
            {
                PositionViewModel model = PositionViewModels[index - 1];

                model.SelectedTenor = index % 2 == 0 ? model.Tenors[1] : model.Tenors[0];
                model.SelectedType = index < 3 ? model.Types[0] : model.Types[1];
                model.SelectedStrike = null;

                OnTypeSelected(index - 1, model.SelectedType);
            }
        }

        void SetupExecuteEnabled()
        {
            ExecuteEnabled = m_OrderPlacer.CanCreateOrders;
        }

        void SetupOrderPlacer()
        {
            m_OrderPlacer = new MarginCalculatorOrderPlacer(m_EvtaTroTraderService.GetOrderService());
            m_OrderPlacer.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(OrderPlacer_PropertyChanged);
        }

        /// <summary>
        /// Keeps the execute button in step with the placer whenever it reports a change in its
        /// ability to create orders.
        /// </summary>
        void OrderPlacer_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "CanCreateOrders")
            {
                ExecuteEnabled = m_OrderPlacer.CanCreateOrders;
            }
        }

        /// <summary>
        /// Converts back, e.g. 12345 / 10000 = 1.2345. Header margin is recomputed only for a
        /// positive header quantity, and each row repricing may recompute margin again.
        /// </summary>
        void OnLastIntegerChanged()
        {
            double toOutput = LastInteger / m_Factor;

            Last = toOutput;

            CalculateMarginBasedOnHeaderPosition();

            UpdatePremiumForPositionControls();
        }

        void CalculateMarginBasedOnHeaderPosition()
        {
            if (Quantity > 0)
                CalculateMargin(null);
        }

        void UpdatePremiumForPositionControls()
        {
            for (int i = 0; i < PositionViewModels.Length; i++)
            {
                UpdatePremium(i);
            }
        }

        void SetupTypes()
        {
            // The header row always carries the straddle type; the rows get Call then Put, an
            // order UpdatePositionViewModels depends on.
            m_HeaderPositionViewModel.SelectedType = new TypeData(LanguageService, EvtaTro.Tools.Common.Data.Types.Straddle);

            foreach (PositionViewModel positionViewModel in m_PositionViewModels)
            {
                positionViewModel.Types = new[]
                                        {
                                            new TypeData(LanguageService, EvtaTro.Tools.Common.Data.Types.Call),
                                            new TypeData(LanguageService, EvtaTro.Tools.Common.Data.Types.Put)
                                        };
            }
        }

        /// <summary>
        /// With resetTenorToDefault, the full tenor list is loaded and its default is applied to
        /// every row. Otherwise the list is only relocalized and defaultValue stays null, so
        /// selections are kept. Strikes are rebuilt for each row either way.
        /// </summary>
        void SetupTenors(SymbolData symbol, bool resetTenorToDefault)
        {
            TenorData defaultValue = null;

            TenorData[] tenors = null;
            if (resetTenorToDefault)
                tenors = m_SetupHelper.SetupTenors(symbol, out defaultValue);
            else
                tenors = m_SetupHelper.UpdateTenorsLocalization(symbol);

            for (int i = 0; i < m_PositionViewModels.Length; i++)
            {
                PositionViewModel positionViewModel = m_PositionViewModels[i];

                positionViewModel.Tenors = tenors;

                if (defaultValue != null)
                    positionViewModel.SelectedTenor = defaultValue;

                SetupStrikes(i);
            }
        }

        TenorData GetSelectedTenorForPosition(PositionViewModel model, TenorData defaultValue)
        {
            TenorData tenor = null;

            if (defaultValue != null)
            {
                tenor = defaultValue;
            }
            else
            {
                LookUpDateEditMode mode = GetTenorEditMode(model.Quantity);
                TenorData tenorData = model.Tenors.GetTenorData(mode, model.SelectedTenor);
                if (tenorData != null)
                    tenor = tenorData;
            }

            return tenor;
        }

        public void UpdateTenorsLocalization(int index)
        {
            PositionViewModel model = m_PositionViewModels[index];
            model.Tenors = m_SetupHelper.UpdateTenorsLocalization(SelectedSymbol);
        }

        void SetTenorEditMode(int index)
        {
            // The edit mode follows the row quantity and is assigned only when it differs, so no
            // redundant change is raised.
            PositionViewModel positionViewModel = m_PositionViewModels[index];
            if (positionViewModel != null)
            {
                LookUpDateEditMode newMode = GetTenorEditMode(positionViewModel.Quantity);
                if (positionViewModel.TenorEditMode != newMode)
                    positionViewModel.TenorEditMode = newMode;
            }
        }

        TenorData GetTenorDataByValue(int index, DateTime expiry)
        {
            PositionViewModel positionViewModel = m_PositionViewModels[index];

            return positionViewModel.Tenors.GetTenorDataByValue(expiry);
        }

        void SetupStrikes(int index)
        {
            // Without a selected symbol, strikes are left untouched.
            if (SelectedSymbol == null)
                return;

            PositionViewModel model = m_PositionViewModels[index];
            if (model != null && model.SelectedType != null && model.SelectedTenor != null)
            {
                // Strikes are looked up by tenor name when there is one, otherwise by the tenor's
                // date; the current strike and quantity feed the lookup.
                if (!string.IsNullOrEmpty(model.SelectedTenor.TenorName))
                {
                    model.StrikeProperties = GetStrikeProperties(model.SelectedTenor.TenorName, model.SelectedType.Type, model.Quantity, model.SelectedStrike);
                }
                else
                {
                    model.StrikeProperties = GetStrikeProperties(model.SelectedTenor.Value, model.SelectedType.Type, model.Quantity, model.SelectedStrike);
                }

                // The selection is replaced by the lookup's default, so a strike the user picked
                // survives only if the lookup returns it as DefaultValue.
                model.SelectedStrike = model.StrikeProperties.DefaultValue;
            }
        }

        void SetupWindowTitle()
        {
            WindowTitle = LanguageService.GetString("label.margin.calculator.titlecase");
        }

        /// <summary>
        /// The one-argument form always allows a margin recalculation.
        /// </summary>
        void UpdatePremium(int index)
        {
            UpdatePremium(index, true);
        }

        void SetupStrikesAndUpdatePremium(int index)
        {
            SetupStrikes(index);
            UpdatePremium(index);
        }

        void UpdatePremium(int index, bool calculateMargin)
        {
            MarginCalculatorInput input = CreateMarginCalculatorInput(index);

            MarginCalculatorOutput output = m_Calculator.CalculatePremium(input);
            m_PositionViewModels[index].Last = output.Premium;

            // Margin is recomputed only when asked and this row holds a positive quantity.
            if (calculateMargin && input.Quantity > 0)
                CalculateMargin(index);
        }

        /// <summary>
        /// Combines the selected row, or the header when index is null, with a snapshot of all four
        /// rows and the header. SelectedSymbol.Value must lie within the SAMValues array built in
        /// Setup.
        /// </summary>
        MarginCalculatorInput CreateMarginCalculatorInput(int? index)
        {
            PositionViewModel model = GetPositionViewModelFor(index);
            PositionData currentPositionData = GetPositionDataFor(model);

            return new MarginCalculatorInput
            {
                Symbol = SelectedSymbol.Symbol,
                Conversion = m_Conversion,
                IsUnitTrade = m_UnitTrade,
                BuySell = currentPositionData.BuySell,
                Type = currentPositionData.Type,
                Strike = currentPositionData.Strike,
                Quantity = currentPositionData.Quantity,
                Last = currentPositionData.Last,
                Tenor = currentPositionData.Tenor,
                Expiry = currentPositionData.Expiry,
                HeaderBuySell = BuySell,
                HeaderQuantity = Quantity,
                HeaderLast = Last,
                PositionData = GetDataFromPositionViewModel(),
                SAMValues = m_SAMValues[SelectedSymbol.Value]
            };
        }

        PositionData[] GetDataFromPositionViewModel()
        {
            return m_PositionViewModels.Select(p => GetPositionDataFor(p)).ToArray();
        }

        PositionData GetPositionDataFor(PositionViewModel p)
        {
            // Missing selections get fixed fallbacks: no tenor gives DateTime.MinValue and an
            // empty name, no type gives Put, and no strike gives 1.
            PositionData positionData = new PositionData
            {
                BuySell = p.BuySell,
                Last = p.Last,
                Expiry = p.SelectedTenor == null ? DateTime.MinValue : p.SelectedTenor.Value,
                Tenor = p.SelectedTenor == null ? "" : p.SelectedTenor.TenorName,
                Quantity = p.Quantity,
                Type = p.SelectedType == null ? EvtaTro.Tools.Common.Data.Types.Put : p.SelectedType.Type,
                Strike = p.SelectedStrike != null ? p.SelectedStrike.Value : 1
            };
            return positionData;
        }

        PositionViewModel GetPositionViewModelFor(int? index)
        {
            if (index == null)
                return m_HeaderPositionViewModel;

            return m_PositionViewModels[(int)index];
        }

        /// <summary>
        /// The calculator's margin reads only the symbol, the header fields and the four-row
        /// snapshot, so the result is the same whichever index is passed.
        /// </summary>
        void CalculateMargin(int? index)
        {
            MarginCalculatorInput input = CreateMarginCalculatorInput(index);
            Margin = m_Calculator.CalculateMargin(input).Margin;
        }

        /// <summary>
        /// A false CalculateMargin flag consumes one skipped pass and returns. In unit-trade mode
        /// the layout rebalance may cap the quantity and turn margin off, and the flag is then
        /// reset to true for the next change. The header's quantity goes through the Quantity
        /// setter, which notifies the placer. A row notifies the placer with its index and then
        /// stores the possibly capped quantity.
        /// </summary>
        void OnQuantityChangedCore(int? index, int quantity)
        {
            PositionViewModel model = GetPositionViewModelFor(index);

            if (!model.CalculateMargin)
            {
                model.CalculateMargin = true;
                return;
            }

            if (m_UnitTrade)
            {
                int newQuantity;
                bool newCalculateMargin;
                BuySell newHeaderBuySell;
                UpdateLayoutAfterQuantityChanged(model, quantity, m_HeaderPositionViewModel.BuySell, model.CalculateMargin, out newQuantity, out newHeaderBuySell, out newCalculateMargin);

                m_HeaderPositionViewModel.BuySell = newHeaderBuySell;
                quantity = newQuantity;
                model.CalculateMargin = newCalculateMargin;

                OnPropertyChanged(LayoutProperty);
            }

            if (model.CalculateMargin)
            {
                CalculateMargin(index);
            }
            else
            {
                model.CalculateMargin = true;
            }

            if (model == m_HeaderPositionViewModel)
            {
                Quantity = quantity;
                return;
            }

            m_OrderPlacer.OnQuantityChanged(index, quantity);
            model.Quantity = quantity;
        }

        /// <summary>
        /// Call quantities sum into sellCount and all other rows into buyCount, so every row needs
        /// a SelectedType. Each side is enabled only when its count is nonzero, and one available
        /// side forces the header to it. With both sides nonzero, the direction is kept unless Buy
        /// had been disabled before, which gives Sell. Example: a Call row of 3 and Put rows of 0
        /// give Sell, and a header quantity of 5 is cut to 3 with margin skipped. When both counts
        /// are 0, quantity becomes 0 and its input is disabled.
        /// </summary>
        void UpdateLayoutAfterQuantityChanged(PositionViewModel model, int quantity, BuySell headerBuySell, bool calculateMargin, out int newQuantity, out BuySell newHeaderBuySell, out bool newCalculateMargin)
        {
            newCalculateMargin = calculateMargin;
            newQuantity = quantity;
            newHeaderBuySell = headerBuySell;

            int sellCount = 0;
            int buyCount = 0;
            for (int i = 0; i < PositionViewModels.Length; i++)
            {
                if (PositionViewModels[i].SelectedType.Type == EvtaTro.Tools.Common.Data.Types.Call)
                {
                    sellCount += PositionViewModels[i].Quantity;
                }
                else
                {
                    buyCount += PositionViewModels[i].Quantity;
                }
            }

            if (sellCount != 0)
            {
                Layout.CommonRadioGroup.SellEnabled = true;
                if (Layout.CommonRadioGroup.BuyEnabled == false)
                {
                    newHeaderBuySell = BuySell.Sell;
                }
            }
            else
            {
                Layout.CommonRadioGroup.SellEnabled = false;
                newHeaderBuySell = BuySell.Buy;
            }

            if (buyCount != 0)
            {
                Layout.CommonRadioGroup.BuyEnabled = true;
                if (Layout.CommonRadioGroup.SellEnabled == false)
                {
                    newHeaderBuySell = BuySell.Buy;
                }
            }
            else
            {
                Layout.CommonRadioGroup.BuyEnabled = false;
                newHeaderBuySell = BuySell.Sell;
            }

            if (newHeaderBuySell == BuySell.Buy && quantity > buyCount)
            {
                newQuantity = buyCount;
                newCalculateMargin = false;
            }

            if (newHeaderBuySell == BuySell.Sell && quantity > sellCount)
            {
                newQuantity = sellCount;
                newCalculateMargin = false;
            }

            if ((Layout.CommonRadioGroup.BuyEnabled == false) && (Layout.CommonRadioGroup.SellEnabled == false))
            {
                newQuantity = 0;
                Layout.QuantityEnabled = false;
            }
            else
            {
                Layout.QuantityEnabled = true;
            }
        }

        void SetupBTTTCashTraderDependentProperties()
        {
            m_IsBTTCashTrader = m_EvtaTroTraderService.IsBTTCashTrader;
        }

        void SetupUnitTradeAndBaseCurrency()
        {
            m_BaseCurrency = m_EvtaTroTraderService.BaseCurrency;
            m_UnitTrade = m_EvtaTroTraderService.IsUnitTrade;
        }

        void SetupLayout()
        {
            Layout = MarginCalculatorLayout.Create(m_UnitTrade, m_IsBTTCashTrader);
        }

        static SAMValues[] CreateSAMValuesArray(int length)
        {
            // One empty entry per symbol, with every field at 0.
            SAMValues[] samValues = new SAMValues[length];

            for (int i = 0; i < length; i++)
            {
                samValues[i] = new SAMValues();
            }

            return samValues;
        }

        void OnSymbolSelectedCore(SymbolData symbol)
        {
            m_EvtaTroTraderService.GetPricesService(symbol.Symbol);

            DateTime lastTime = DateTime.UtcNow;
            
            // The header price is the underlying mid taken from an option quote at the current UTC
            // time; a zero result is replaced by 1.
            double last = OptionQuoteHelper.GetQuote(0.1, EvtaTro.Tools.Common.Data.Types.Call, symbol.Symbol, lastTime, m_EvtaTroTraderService).UnderlyingValue(PriceValueTypes.Mid);
            if (last == 0)
            {
                last = 1;
            }

            Last = last;

            m_Conversion = m_EvtaTroTraderService.GetConversionLast(symbol.Symbol, m_BaseCurrency, m_EvtaTroTraderService.GetServerTime());

            // Prices above 10 use two decimals and factor 100, e.g. 105.5 gives 10550. Smaller
            // ones use four decimals and factor 10000, e.g. 1.2345 gives about 12345.
            if (last > 10.0d)
            {
                DoubleFormat = DoubleFormat.TwoDecimalPlaces;
                Factor = 100;
            }
            else
            {
                DoubleFormat = DoubleFormat.FourDecimalPlaces;
                Factor = 10000;
            }

            // Assigned last, after Factor is set, so the cascade reprices every row with the new
            // scale.
            LastInteger = last * m_Factor;
        }
    }
}
