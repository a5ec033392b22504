/*
 * Drives the option calculator screen. It loads tenors and types for a symbol, reads the symbol's
 * last price, and sends the current selection to IOptionCalculator. It then publishes the premium,
 * Greeks, table and chart through change notifications. Setup must run first: it logs in and
 * builds the order placer and SetupHelper that later steps use. Selecting a symbol, type or tenor
 * rebuilds the strike range and recomputes the premium, while selecting a strike only recomputes
 * the premium. Placing an order reads the current selection and Ask through GetOrderPlacer.
 */
using System;
using System.Linq;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Interfaces;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.Common.ViewModel;
using EvtaTro.Tools.OptionCalculator.Model.Calculations;
using EvtaTro.Tools.OptionCalculator.Model.Calculations.Data;

namespace EvtaTro.Tools.OptionCalculator.View.ViewModel
{
    public class OptionCalculatorViewModel : ViewModelBase
    {
        public const string StrikesProperty = "Strikes";
        public const string UnderlyingProperty = "Underlying";
        public const string VolatilityProperty = "Volatility";
        public const string DoubleFormatProperty = "DoubleFormat";
        public const string ChartDataProperty = "ChartData";
        public const string TableDataProperty = "TableData";
        public const string TypesProperty = "Types";
        public const string PremiumProperty = "Premium";
        public const string DaysToExpireProperty = "DaysToExpire";
        public const string GammaProperty = "Gamma";
        public const string DeltaProperty = "Delta";
        public const string ThetaProperty = "Theta";
        public const string VegaProperty = "Vega";
        public const string BidProperty = "Bid";
        public const string AskProperty = "Ask";
        public const string TenorEditModeProperty = "TenorEditMode";

        /// <summary>
        /// Produces premium, Greeks, table and chart data. A null result is treated as "no data" in
        /// UpdatePremium.
        /// </summary>
        private readonly IOptionCalculator m_Calculator;
        private SetupHelper m_SetupHelper;
        private TypeData[] m_Types;
        private StrikeRangeProperties m_Strikes;
        private TenorData[] m_Tenors;
        /// <summary>
        /// The table and chart objects are created once and updated in place, so bindings keep the
        /// same instances. Content changes are signalled through TableDataProperty and
        /// ChartDataProperty.
        /// </summary>
        private readonly OptionCalculatorTable m_TableData = new OptionCalculatorTable();
        private readonly OptionCalculatorChart m_ChartData = new OptionCalculatorChart();
        private double m_Underlying;
        private double m_Volatility;
        private double m_DaysToExpire;
        private double m_Premium;
        private double m_Delta;
        private double m_Gamma;
        private double m_Theta;
        private double m_Vega;
        private LookUpDateEditMode m_TenorEditMode;
        private TypeData m_SelectedType;
        private TenorData m_SelectedTenor;
        private DoubleFormat m_Format;
        /// <summary>
        /// Set together with DoubleFormat in UpdateFormatAndFactor: 100 for four-decimal symbols
        /// and 10000 for pip symbols. Factor raises no change notification.
        /// </summary>
        private double m_Factor;
        /// <summary>
        /// Created in Setup. SetupExecuteEnabled and GetOrderPlacer both dereference it, so they
        /// must not run before Setup.
        /// </summary>
        private OptionCalculatorOrderPlacer m_OrderPlacer;
        private double m_Bid;
        private double m_Ask;

        public OptionCalculatorViewModel(IEvtaTroTraderService evtaTroTraderService, ILanguageService languageService,
            IOptionCalculator calculator)
            : base(evtaTroTraderService, languageService)
        {
            m_Calculator = calculator;
        }

        public TypeData[] Types => m_Types;

        public StrikeRangeProperties StrikeProperties
        {
            get => m_Strikes;
            private set
            {
                m_Strikes = value;
                OnPropertyChanged(StrikesProperty);
            }
        }

        public TenorData[] Tenors => m_Tenors;

        public LookUpDateEditMode TenorEditMode
        {
            get => m_TenorEditMode;
            private set
            {
                m_TenorEditMode = value;
                OnPropertyChanged(TenorEditModeProperty);
            }
        }

        public double Underlying
        {
            get => m_Underlying;
            private set
            {
                m_Underlying = value;
                OnPropertyChanged(UnderlyingProperty);
            }
        }

        public double Volatility
        {
            get => m_Volatility;
            private set
            {
                m_Volatility = value;
                OnPropertyChanged(VolatilityProperty);
            }
        }

        public double DaysToExpire
        {
            get => m_DaysToExpire;
            private set
            {
                m_DaysToExpire = value;
                OnPropertyChanged(DaysToExpireProperty);
            }
        }

        /// <summary>
        /// Recomputed on every read and never notified, so a bound view has to re-read it after
        /// Underlying, Volatility or DaysToExpire change.
        /// </summary>
        public double StandardDeviation => m_Underlying * OptionQuoteHelper.GetStandardDeviation(m_Volatility, m_DaysToExpire);

        public double Premium
        {
            get => m_Premium;
            private set
            {
                m_Premium = value;
                OnPropertyChanged(PremiumProperty);
            }
        }

        /// <summary>
        /// Unlike the other calculated values, Bid and Ask have public setters. UpdatePremium
        /// overwrites them on each recalculation.
        /// </summary>
        public double Bid
        {
            get => m_Bid;
            set
            {
                m_Bid = value;
                OnPropertyChanged(BidProperty);
            }
        }
        public double Ask
        {
            get => m_Ask;
            set
            {
                m_Ask = value;
                OnPropertyChanged(AskProperty);
            }
        }
        public double Delta
        {
            get => m_Delta;
            private set
            {
                m_Delta = value;
                OnPropertyChanged(DeltaProperty);
            }
        }

        public double Gamma
        {
            get => m_Gamma;
            private set
            {
                m_Gamma = value;
                OnPropertyChanged(GammaProperty);
            }
        }

        public double Theta
        {
            get => m_Theta;
            private set
            {
                m_Theta = value;
                OnPropertyChanged(ThetaProperty);
            }
        }

        public double Vega
        {
            get => m_Vega;
            private set
            {
                m_Vega = value;
                OnPropertyChanged(VegaProperty);
            }
        }

        public OptionCalculatorTable TableData => m_TableData;

        /// <summary>
        /// This setter raises no change notification. SetupTenors can also write the backing field
        /// directly through an out argument.
        /// </summary>
        public TenorData SelectedTenor
        {
            get => m_SelectedTenor;
            private set => m_SelectedTenor = value;
        }
        public TypeData SelectedType
        {
            get => m_SelectedType;
            private set => m_SelectedType = value;
        }
        /// <summary>
        /// Passed to the strike range lookup as the current strike and then replaced by the range's
        /// default value in SetupStrikes.
        /// </summary>
        public double SelectedStrike { get; private set; }
        public OptionCalculatorChart ChartData => m_ChartData;
        public DoubleFormat DoubleFormat
        {
            get => m_Format;
            private set
            {
                m_Format = value;
                OnPropertyChanged(DoubleFormatProperty);
            }
        }
        public double Factor => m_Factor;

        #region Public methods

        /// <summary>
        /// The call order matters. Login comes before any service use. The order placer must exist
        /// before SetupExecuteEnabled reads CanCreateOrders. SetupHelper and the type list must
        /// exist before OnSymbolSelected builds tenors and reads SelectedType. An exception is
        /// logged and swallowed, so the remaining steps are skipped silently.
        /// </summary>
        public void Setup()
        {
            try
            {
                m_EvtaTroTraderService.Login();

                SetupOrderPlacer();
                SetupExecuteEnabled();

                m_SetupHelper = new SetupHelper(m_EvtaTroTraderService, LanguageService);

                SetupWindowTitle();
                SetupSymbols();
                SetupTypes();
                OnSymbolSelected(SelectedSymbol);
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log(e);
            }
        }

        public override void OnSymbolSelected(SymbolData symbol)
        {
            base.OnSymbolSelected(symbol);

            // Clearing the strike keeps the previous symbol's strike from being sent into the new
            // symbol's strike range lookup.
            SelectedStrike = 0.0;
            OnSymbolSelectedCore(symbol, resetTenorToDefault: true);
        }

        /// <summary>
        /// The strike range depends on the option type, so a type change rebuilds the range before
        /// recomputing the premium.
        /// </summary>
        public void OnTypeSelected(TypeData type)
        {
            SelectedType = type;

            SetupStrikesAndUpdatePremium();
        }

        /// <summary>
        /// A strike change keeps the existing range and only recomputes the premium.
        /// </summary>
        public void OnStrikeSelected(double strike)
        {
            SelectedStrike = strike;

            UpdatePremium();
        }

        public void OnTenorSelected(TenorData tenor)
        {
            SelectedTenor = tenor;

            SetupStrikesAndUpdatePremium();
        }

        /// <summary>
        /// Reuses the known tenor whose value matches the date. Otherwise it builds an ad hoc tenor
        /// labelled with the localized date pattern.
        /// </summary>
        public void OnTenorSelected(DateTime dateTime)
        {
            var tenor = GetTenorDataByValue(dateTime);
            if (tenor == null)
            {
                tenor = new TenorData(LanguageService.FormatDate(dateTime,
                    LanguageService.GetString("other.format.option.sheet.date.pattern")), dateTime);
            }

            OnTenorSelected(tenor);
        }

        private TenorData GetTenorDataByValue(DateTime expiry)
        {
            return m_Tenors.GetTenorDataByValue(expiry);
        }

        /// <summary>
        /// For example, a column value of 2.5 gives "2.50" followed by a space and the localized
        /// abbreviation, because "0.00" rounds to two decimals.
        /// </summary>
        public string GetDaysToExpireColumnCaption(int columnIndex)
        {
            var setup = TableData.GetDaysToExpireForColumnCaption(columnIndex);
            return string.Format("{0:0.00} {1}",
                setup, LanguageService.GetString("label.days.to.expire.abbr.titlecase"));
        }

        /// <summary>
        /// Refetches prices but keeps the chosen tenor and current strike, unlike OnSymbolSelected.
        /// The finally block clears the working indicator even when an exception escapes.
        /// </summary>
        public void OnGetLivePricesClick()
        {
            try
            {
                ShowWorking();
                OnSymbolSelectedCore(SelectedSymbol, resetTenorToDefault: false);
            }
            finally
            {
                HideWorking();
            }
        }

        /// <summary>
        /// Relabels the tenors in the current language without changing the selected tenor.
        /// </summary>
        public void UpdateTenorsLocalization()
        {
            SetupTenors(SelectedSymbol, resetTenorToDefault: false);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Loads the current selection into the placer just before handing it out, so every order
        /// reflects the latest strike, tenor and Ask. The cast requires SelectedTenor to be a
        /// LookUpEditItem&lt;DateTime&gt;; otherwise an InvalidCastException is thrown.
        /// </summary>
        protected override IOrderPlacer GetOrderPlacer()
        {
            m_OrderPlacer.SetupParameters(SelectedStrike, SelectedSymbol.Symbol, SelectedType.Type, SelectedTenor.TenorName,
                ((LookUpEditItem<DateTime>)SelectedTenor).Value, DoubleFormat, m_Ask);
            return m_OrderPlacer;
        }

        /// <summary>
        /// Always rebuilds the strike range. It recomputes the premium only when the tenor edit
        /// mode or the resulting strike changed, compared exactly with the values captured before.
        /// </summary>
        protected override void OnConfigurationEvent()
        {
            var tenorEditMode = TenorEditMode;
            double strike = SelectedStrike;
            SetTenorEditMode();

            SetupStrikes();
            if (TenorEditMode != tenorEditMode || SelectedStrike != strike)
            {
                UpdatePremium();
            }
        }

        private void SetupExecuteEnabled()
        {
            ExecuteEnabled = m_OrderPlacer.CanCreateOrders;
        }

        private void SetupOrderPlacer()
        {
            m_OrderPlacer = new OptionCalculatorOrderPlacer(m_EvtaTroTraderService.GetOrderService());
        }

        private void SetupWindowTitle()
        {
            WindowTitle = LanguageService.GetString("label.option.calculator.titlecase");
        }

        private void SetupTypes()
        {
            m_Types = new[]
            {
                new TypeData(LanguageService, EvtaTro.Tools.Common.Data.Types.Call),
                new TypeData(LanguageService, EvtaTro.Tools.Common.Data.Types.Put)
            };

            m_SelectedType = m_Types.First();
        }

        private void SetupStrikes()
        {
            // A named tenor is passed as-is. A date-only tenor passes its expiry date instead.
            if (!string.IsNullOrEmpty(SelectedTenor.TenorName))
            {
                // No need to compute a date as the tenor was known
                StrikeProperties = GetStrikeProperties(SelectedTenor.TenorName, SelectedType.Type, 1L,
                    SelectedStrike);
            }
            else
            {
                StrikeProperties = GetStrikeProperties(((LookUpEditItem<DateTime>)SelectedTenor).Value, SelectedType.Type, 1L,
                    SelectedStrike);
            }

            // The strike passed in above is only an input to the lookup. The range's default
            // always becomes the selected strike.
            SelectedStrike = StrikeProperties.DefaultValue;
        }

        private void SetupTenors(SymbolData symbol, bool resetTenorToDefault)
        {
            if (resetTenorToDefault)
            {
                // The out argument writes m_SelectedTenor directly, so the SelectedTenor setter is
                // not involved.
                m_Tenors = m_SetupHelper.SetupTenors(symbol, out m_SelectedTenor);
            }
            else
            {
                m_Tenors = m_SetupHelper.UpdateTenorsLocalization(symbol);
            }
        }

        /// <summary>
        /// Assigns only on a real change, so listeners receive no TenorEditMode notification when
        /// the mode is unchanged.
        /// </summary>
        private void SetTenorEditMode()
        {
            var mode = GetTenorEditMode(1L);
            if (TenorEditMode != mode)
            {
                TenorEditMode = mode;
            }
        }

        /// <summary>
        /// The order is required. Tenors first, because SetupStrikes reads SelectedTenor. The
        /// underlying price next, because UpdateFormatAndFactor reads m_Underlying. The format
        /// last, because UpdatePremium uses m_Format to round Last.
        /// </summary>
        private void OnSymbolSelectedCore(SymbolData symbol, bool resetTenorToDefault)
        {
            SetupTenors(symbol, resetTenorToDefault);

            Underlying = m_EvtaTroTraderService.GetPricesService(symbol.Symbol).GetLast();

            UpdateFormatAndFactor();
            SetTenorEditMode();
            SetupStrikesAndUpdatePremium();
        }

        /// <summary>
        /// For example, an underlying of 105.3 gives FourDecimals with factor 100, while 1.2345 or
        /// exactly 10.0 gives Pip with factor 10000. Setting DoubleFormat also notifies
        /// DoubleFormatHelper.
        /// </summary>
        private void UpdateFormatAndFactor()
        {
            if (m_Underlying > 10.0)
            {
                DoubleFormat = DoubleFormat.FourDecimals;
                m_Factor = 100.0;
            }
            else
            {
                DoubleFormat = DoubleFormat.Pip;
                m_Factor = 10000.0;
            }
        }

        private void SetupStrikesAndUpdatePremium()
        {
            SetupStrikes();
            UpdatePremium();
        }

        /// <summary>
        /// Builds the input from the current selection, with Last rounded to the precision of the
        /// current format. It then either publishes the calculator's output or, when the output is
        /// null, zeroes every value and empties the table and chart.
        /// </summary>
        private void UpdatePremium()
        {
            var input = new OptionCalculatorInput
            {
                Tenor = SelectedTenor.TenorName,
                Expiry = ((LookUpEditItem<DateTime>)SelectedTenor).Value,
                Symbol = SelectedSymbol.Symbol,
                Type = SelectedType.Type,
                Strike = SelectedStrike,
                Last = FormatHelper.FormatDoubleToNumber(Underlying, m_Format),
                DecimalPlaces = FormatHelper.GetPrecisionsForNumericFormat(m_Format)
            };

            var output = m_Calculator.Calculate(input);

            if (output != null)
            {
                // The calculator's underlying replaces the fetched price. The format and factor
                // are not re-evaluated here, only on the next symbol selection or price refresh.
                Underlying = output.Underlying;
                Premium = output.Premium;
                Bid = output.Bid;
                Ask = output.Ask;
                DaysToExpire = output.DaysToExpire;
                Gamma = GetGamma(output.Gamma, m_Format);
                Delta = output.Delta;
                Theta = output.Theta;
                Vega = output.Vega;
                Volatility = output.Volatility;
                
                // Copies the four day-to-expiry column captions from the output into the table
                // object that the view is bound to.
                for (var i = 0; i < 4; i++)
                {
                    TableData.SetDaysToExpireForColumnCaption(i, output.TableData.GetDaysToExpireForColumnCaption(i));
                }

                // The table keeps the same instance, so its rows are replaced first and the change
                // is then announced explicitly.
                TableData.Rows = output.TableData.Rows;
                OnPropertyChanged(TableDataProperty);

                ChartData.Series = output.ChartData.Series;
                OnPropertyChanged(ChartDataProperty);
            }
            else
            {
                Underlying = 0.0;
                Premium = 0.0;
                Bid = 0.0;
                Ask = 0.0;
                DaysToExpire = 0.0;
                Gamma = 0.0;
                Delta = 0.0;
                Theta = 0.0;
                Vega = 0.0;
                Volatility = 0.0;
                // The fallback path sets Gamma to 0 directly, without GetGamma, and leaves
                // DoubleFormatHelper to switch to its zero-volatility formats.
                for (var i = 0; i < 4; i++)
                {
                    TableData.SetDaysToExpireForColumnCaption(i, 0.0);
                }

                TableData.Resize(0);
                OnPropertyChanged(TableDataProperty);

                ChartData.Series = new OptionCalculatorSeries[] {};
                OnPropertyChanged(ChartDataProperty);
            }
        }

        /// <summary>
        /// Under Pip format gamma is divided by 100, so 250 becomes 2.5. Any other format returns
        /// gamma unchanged.
        /// </summary>
        private double GetGamma(double gamma, DoubleFormat format)
        {
            if (format == DoubleFormat.Pip)
            {
                return gamma / 100.0;
            }

            return gamma;
        }
        #endregion
    }
}
