/*
 * Drives the volatility pricing screen by gathering prices, settings and model rows, and handing
 * them to the calculator in three ways. Calculate rebuilds everything when a tenor is chosen,
 * CalculatePremiums refreshes tables and charts after edits, and CalculateModel fits parameters
 * that are written back into the modified settings. Setup must run first: it logs in, loads tenors
 * and prices, and runs the first full calculation. Two SettingsViewModel instances, current and
 * modified, share this state. Edits to the modified one trigger a premium refresh unless the
 * change comes from this class inside a BeginUpdateFromParentModel/EndUpdateFromParentModel
 * bracket.
 */
using System;
using System.Runtime.CompilerServices;
using System.Drawing;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.Controls.Settings;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.VolatilityPricingModel.View.Data;
using EvtaTro.Tools.VolatilityPricingModel.Model.Data;
using EvtaTro.Tools.VolatilityPricingModel.Model.Calculations;
using FxBPricesInterfaces;
using EvtaTro.Tools.VolatilityPricingModel.Model.Calculations.Data;
using EvtaTro.Tools.Common.Services.FxPrices;

namespace EvtaTro.Tools.VolatilityPricingModel.View.ViewModel
{
	public class VolatilityPricingModelViewModel : Common.ViewModel.ViewModelBase, IModelContainer
	{
		public VolatilityPricingModelViewModel(IEvtaTroTraderService evtaTroTraderService, ILanguageService languageService, IStyleService styleService, IVolatilityPricingCalculator calculator) : base(evtaTroTraderService, languageService)
		{
			// Both style objects are loaded before any color or top-row property can be read,
			// since those read m_Style and m_CommonStyle.
			ResetStyle(styleService);

			m_Calculator = calculator;
			m_SetupHelper = new SetupHelper(evtaTroTraderService, languageService);
			m_ModelItems = new ModelItemCollection(this);
			m_CurrentSettings = new SettingsViewModel(SettingsUserControlType.Current, languageService);
			m_ModifiedSettings = new SettingsViewModel(SettingsUserControlType.Modified, languageService);

			// The handler skips changes made between BeginUpdateFromParentModel and
			// EndUpdateFromParentModel, so bulk writes from this class cause no premium refresh
			// per field.
			m_ModifiedSettings.SettingsInputChanged += new EventHandler<SettingsInputChangedEventArgs>(m_ModifiedSettings_SettingsInputChanged);
		}

		public const string ModelModeProperty = "ModelMode";
		public VolatilityPricingModelMode ModelMode
		{
			get
			{
				return m_ModelMode;
			}
			set
			{
				m_ModelMode = value;
				OnPropertyChanged(ModelModeProperty);
			}
		}

		public TenorData[] Tenors
		{
			get
			{
				return m_Tenors;
			}
			set
			{
				m_Tenors = value;
			}
		}

		public const string UnderlyingProperty = "Underlying";
		public double Underlying
		{
			get
			{
				return m_Underlying;
			}
			private set
			{
				m_Underlying = value;
				OnPropertyChanged(UnderlyingProperty);
			}
		}

		public const string DaysToExpireProperty = "DaysToExpire";
		public double DaysToExpire
		{
			get
			{
				return m_DaysToExpire;
			}
			set
			{
				m_DaysToExpire = value;
				OnPropertyChanged(DaysToExpireProperty);
			}
		}

		public DateTime OptionDateTime { get; set; }

		public TenorData SelectedTenor
		{
			get
			{
				return m_SelectedTenor;
			}
			set
			{
				m_SelectedTenor = value;
			}
		}

		public SettingsViewModel CurrentSettings
		{
			get
			{
				return m_CurrentSettings;
			}
		}

		public SettingsViewModel ModifiedSettings
		{
			get
			{
				return m_ModifiedSettings;
			}
		}

		public const string CurrentPremiumTableProperty = "CurrentPremiumTable";
		public PremiumTable CurrentPremiumTable
		{
			get
			{
				return m_CurrentPremiumTable;
			}
			set
			{
				m_CurrentPremiumTable = value;
				OnPropertyChanged(CurrentPremiumTableProperty);
			}
		}

		public const string ModifiedPremiumTableProperty = "ModifiedPremiumTable";
		public PremiumTable ModifiedPremiumTable
		{
			get
			{
				return m_ModifiedPremiumTable;
			}
			set
			{
				m_ModifiedPremiumTable = value;
				OnPropertyChanged(ModifiedPremiumTableProperty);
			}
		}

		public const string Premium20ChartProperty = "Premium20Chart";
		public PremiumChart Premium20Chart
		{
			get
			{
				return m_Premium20Chart;
			}
			set
			{
				m_Premium20Chart = value;
				OnPropertyChanged(Premium20ChartProperty);
			}
		}

		public const string Premium80ChartProperty = "Premium80Chart";
		public PremiumChart Premium80Chart
		{
			get
			{
				return m_Premium80Chart;
			}
			set
			{
				m_Premium80Chart = value;
				OnPropertyChanged(Premium80ChartProperty);
			}
		}

		public const string SkewChartProperty = "SkewChart";
		public SkewChart SkewChart
		{
			get
			{
				return m_SkewChart;
			}
			set
			{
				m_SkewChart = value;
				OnPropertyChanged(SkewChartProperty);
			}
		}

		public const string RegressionChartProperty = "RegressionChart";
		public RegressionChart RegressionChart
		{
			get
			{
				return m_RegressionChart;
			}
			set
			{
				m_RegressionChart = value;
				OnPropertyChanged(RegressionChartProperty);
			}
		}

		public const string TopRowInModifiedPremiumTableProperty = "TopRowInModifiedPremiumTable";
		public const string TopRowInCurrentPremiumTableProperty = "TopRowInCurrentPremiumTable";
		/// <summary>
		/// Setting either top-row property writes both fields, keeping the two premium tables
		/// scrolled together. Each setter raises the other table's property name, not its own.
		/// </summary>
		public int TopRowInCurrentPremiumTable
		{
			get
			{
				return m_TopRowInCurrentPremiumTable;
			}
			set
			{
				m_TopRowInCurrentPremiumTable = value;
				m_TopRowInModifiedPremiumTable = value;
				OnPropertyChanged(TopRowInModifiedPremiumTableProperty);
			}
		}
		public int TopRowInModifiedPremiumTable
		{
			get
			{
				return m_TopRowInModifiedPremiumTable;
			}
			set
			{
				m_TopRowInModifiedPremiumTable = value;
				m_TopRowInCurrentPremiumTable = value;
				OnPropertyChanged(TopRowInCurrentPremiumTableProperty);
			}
		}

		public const string TopRowInCurrentChangeTableProperty = "TopRowInCurrentChangeTable";
		public int TopRowInCurrentChangeTable
		{
			get
			{
				return m_TopRowInCurrentChangeTable;
			}
			set
			{
				m_TopRowInCurrentChangeTable = value;
				OnPropertyChanged(TopRowInCurrentChangeTableProperty);
			}
		}

		public const string TopRowInModifiedChangeTableProperty = "TopRowInModifiedChangeTable";
		public int TopRowInModifiedChangeTable
		{
			get
			{
				return m_TopRowInModifiedChangeTable;
			}
			set
			{
				m_TopRowInModifiedChangeTable = value;
				OnPropertyChanged(TopRowInModifiedChangeTableProperty);
			}
		}

		/// <summary>
		/// A new two-element array is built on each read, so a caller that changes it affects no
		/// other caller.
		/// </summary>
		public int[] MarkedRowsInPremiumTables
		{
			get
			{
				return new int[] {
					39,
					40
				};
			}
		}

		public Color CurrentColor
		{
			get
			{
				return m_Style.currentColor.ToCLRColor();
			}
		}

		public Color ModifiedColor
		{
			get
			{
				return m_Style.modifiedColor.ToCLRColor();
			}
		}

		public Color DefaultColor
		{
			get
			{
				return m_CommonStyle.styles.window.font.foreColor.ToCLRColor();
			}
		}

		public const string IsHeaderColoredProperty = "IsHeaderColored";
		public bool IsHeaderColored
		{
			get
			{
				return m_IsHeaderColored;
			}
			private set
			{
				m_IsHeaderColored = value;
				OnPropertyChanged(IsHeaderColoredProperty);
			}
		}

		public VolatilityPricingModelTab SelectedTab
		{
			get
			{
				return m_SelectedTab;
			}
			set
			{
				m_SelectedTab = value;
				// The header is uncolored on the Settings, Premium and Change tabs and colored on
				// any other tab.
				IsHeaderColored = ShouldSettingsHeaderBeColored(value);
			}
		}

		public const string DoubleFormatProperty = "DoubleFormat";
		public DoubleFormat DoubleFormat
		{
			get
			{
				return m_Format;
			}
			set
			{
				m_Format = value;
				OnPropertyChanged(DoubleFormatProperty);
			}
		}

		public const string StrikeFormatProperty = "StrikeFormat";
		public DoubleFormat StrikeFormat
		{
			get
			{
				return m_StrikeFormat;
			}
			set
			{
				m_StrikeFormat = value;
				OnPropertyChanged(StrikeFormatProperty);
			}
		}

		public ModelItemViewModel[] ModelItems
		{
			get
			{
				return m_ModelItems.ToArray();
			}
		}

		/// <summary>
		/// Order matters here. Tenors need a selected symbol, OnSymbolSelected loads prices and
		/// rebuilds tenors, and OnTenorSelected runs the full calculation. Top rows are applied
		/// last from the style. Any exception is logged and swallowed, leaving whatever state was
		/// reached.
		/// </summary>
		public void Setup()
		{
			try
			{
				m_EvtaTroTraderService.Login();

				SetSelectedTab();
				SetupWindowTitle();
				SetupSymbols();
				SetupTenors();

				// OnSymbolSelected already ends by calling OnTenorSelected, so the following call
				// runs UpdateAll a second time with the same tenor.
				OnSymbolSelected(SelectedSymbol);
				OnTenorSelected(SelectedTenor);

				TopRowInCurrentPremiumTable = m_Style.topRowPremium;
				TopRowInModifiedPremiumTable = m_Style.topRowPremium;
				TopRowInCurrentChangeTable = m_Style.topRowChange;
				TopRowInModifiedChangeTable = m_Style.topRowChange;
			}
			catch (Exception ex)
			{
				LoggingService.Instance.Log(ex);
			}
		}

		/// <summary>
		/// Switches back to volatility mode, which replots regression points with each item's
		/// volatility. It then copies the current settings onto the modified ones and recalculates
		/// both sides with UpdateAll.
		/// </summary>
		public void OnResetClick()
		{
			OnVolatilityPricingModelModeChanged(VolatilityPricingModelMode.Volatility);
			m_ModifiedSettings.Settings = m_CurrentSettings.Settings;
			UpdatePremium(UpdateModelContext.UpdateAll);
		}

		public void ResetStyle(IStyleService styleService)
		{
			m_Style = styleService.CreateStyle<VolatilityPricingModelStyle>();
			m_CommonStyle = styleService.CreateStyle<CommonStyle>();
		}

		/// <summary>
		/// Sends the modified settings, model rows and underlying to CalculateModel. The six fitted
		/// parameters are written inside a Begin/End bracket so the settings-changed handler stays
		/// silent. The caller is expected to refresh premiums afterwards, as OnModelClick does.
		/// </summary>
		public void UpdateModel()
		{
			var input = new VolatilityPricingCalculatorInput
			{
				ModifiedSettings = m_ModifiedSettings.Settings,
				ModelItems = m_ModelItems.Data,
				Underlying = m_Underlying
			};

			var result = m_Calculator.CalculateModel(input);

			m_ModifiedSettings.BeginUpdateFromParentModel();
			m_ModifiedSettings.Settings.Crux = result.ModifiedSettings.Crux;
			m_ModifiedSettings.Settings.AtTheMoney = result.ModifiedSettings.AtTheMoney;
			m_ModifiedSettings.Settings.SlopeLower = result.ModifiedSettings.SlopeLower;
			m_ModifiedSettings.Settings.CurveLower = result.ModifiedSettings.CurveLower;
			m_ModifiedSettings.Settings.SlopeUpper = result.ModifiedSettings.SlopeUpper;
			m_ModifiedSettings.Settings.CurveUpper = result.ModifiedSettings.CurveUpper;
			m_ModifiedSettings.EndUpdateFromParentModel();
		}

		public void OnModelClick()
		{
			UpdateModel();
			UpdatePremium(UpdateModelContext.UpdateModified);
		}

		/// <summary>
		/// The tenor list is rebuilt for the new symbol, and that may change SelectedTenor through
		/// the out argument. Prices are then loaded before OnTenorSelected recalculates everything
		/// with them.
		/// </summary>
		public override void OnSymbolSelected(SymbolData symbol)
		{
			base.OnSymbolSelected(symbol);
			m_Tenors = m_SetupHelper.SetupTenors(symbol, out m_SelectedTenor);
			OnSymbolSelectedCore(symbol);
			OnTenorSelected(SelectedTenor);
		}

		/// <summary>
		/// A null tenor is ignored and leaves the previous tenor and all results unchanged.
		/// </summary>
		public void OnTenorSelected(TenorData tenor)
		{
			if (tenor == null)
			{
				return;
			}
			SelectedTenor = tenor;
			UpdateAll();
		}

		/// <summary>
		/// Both arguments are ignored; any settings change refreshes only the modified side.
		/// </summary>
		public void OnSettingsValueChanged(SettingsInput input, double value)
		{
			UpdatePremium(UpdateModelContext.UpdateModified);
		}

		public void OnVolatilityPricingModelModeChanged(VolatilityPricingModelMode mode)
		{
			OnVolatilityPricingModelModeChangedCore(mode, true);
		}

		/// <summary>
		/// Reloads prices for the selected symbol and tenor, then builds fresh settings from the
		/// prices service. These become both the current settings and the modified side's original
		/// settings. Model values are reset and the current side is recalculated from current
		/// premium values. The working indicator is always hidden, but exceptions are not caught
		/// here.
		/// </summary>
		public void OnGetLivePricesClick()
		{
			try
			{
				ShowWorking();
				OnSymbolSelectedCore(SelectedSymbol);

				var settings = new SettingsFactory(m_EvtaTroTraderService.GetPricesSettingsService(SelectedSymbol.Symbol, SelectedTenor.Value)).Create();

				ResetCurrentSettings(settings);
				ResetOriginalSettings(settings);

				m_ModelItems.ResetModelValues();

				UpdatePremium(UpdateModelContext.UpdateCurrent);
			}
			finally
			{
				HideWorking();
			}
		}

		public void UpdateTenorsLocalization()
		{
			m_Tenors = m_SetupHelper.UpdateTenorsLocalization(SelectedSymbol);
		}

		/// <summary>
		/// Writes the edited value straight into the Y of the regression point at the item's index,
		/// then notifies the chart.
		/// </summary>
		void IModelContainer.OnModelItemValueChanged(ModelItemViewModel modelItem, double value)
		{
			m_RegressionChart.StrikePoints[modelItem.Index].Y = value;
			OnPropertyChanged(RegressionChartProperty);
		}

		/// <summary>
		/// Passing false plots the item's ModelValue as Y, not its volatility.
		/// </summary>
		void IModelContainer.OnModelItemStrikeChanged(ModelItemViewModel modelItem, StrikeData strike)
		{
			UpdateRegressionPoint(modelItem, false);
			OnPropertyChanged(RegressionChartProperty);
		}

		//
		// Properties
		//

		private double Ask { get; set; }

		private double Bid { get; set; }

		//
		// Utilities methods
		//

		private void OnVolatilityPricingModelModeChangedCore(VolatilityPricingModelMode mode, bool useVolatilityAsYAxisValue)
		{
			// Setting ModelMode raises its property change before the items switch mode. Every
			// regression point is then replotted, and the chart is notified once at the end.
			ModelMode = mode;

			m_ModelItems.UpdateMode(mode);

			foreach (var modelItem in m_ModelItems.ToArray())
			{
				UpdateRegressionPoint(modelItem, useVolatilityAsYAxisValue);
			}

			OnPropertyChanged(RegressionChartProperty);
		}

		/// <summary>
		/// X becomes the item's selected strike, and Y becomes either the stored volatility or the
		/// model value, depending on the flag.
		/// </summary>
		private void UpdateRegressionPoint(ModelItemViewModel modelItem, bool useVolatilityAsYAxisValue)
		{
			var point = m_RegressionChart.StrikePoints[modelItem.Index];
			point.X = modelItem.SelectedStrike.Value;
			point.Y = useVolatilityAsYAxisValue == true ? modelItem.Data.Volatility : modelItem.ModelValue;
		}

		/// <summary>
		/// Assigns the field directly, so IsHeaderColored is not recomputed here.
		/// </summary>
		private void SetSelectedTab()
		{
			m_SelectedTab = m_Style.selectedTab;
		}

		private void SetupTenors()
		{
			m_Tenors = m_SetupHelper.SetupTenors(SelectedSymbol, out m_SelectedTenor);
		}

		/// <summary>
		/// Needs non-null SelectedTenor and SelectedSymbol. Everything derived from the calculator
		/// output is overwritten, including mode, spread, both settings, tables, charts and expiry.
		/// Model items are refreshed with UpdateAll, so current and modified model values are both
		/// updated.
		/// </summary>
		private void UpdateAll()
		{
			var input = new VolatilityPricingCalculatorInput()
			{
				Tenor = SelectedTenor.TenorName,
				Symbol = SelectedSymbol.Symbol,
				Ask = Ask,
				Bid = Bid,
				Underlying = Underlying
			};
			var output = m_Calculator.Calculate(input);

			ModelMode = output.VolatilityPricingModelMode;
			// m_MinimumSpread is kept because UpdatePremium sends it back to CalculatePremiums
			// later.
			m_MinimumSpread = output.MinimumSpread;
			m_StrikeIncrementOriginal = output.StrikeIncrementOriginal;
			m_CurrentSettings.Settings = output.CurrentSettings;
			m_ModifiedSettings.Settings = output.ModifiedSettings;

			CurrentPremiumTable = output.CurrentPremiumTable;
			ModifiedPremiumTable = output.ModifiedPremiumTable;
			SkewChart = output.SkewChart;
			Premium20Chart = output.PremiumChart20;
			Premium80Chart = output.PremiumChart80;
			RegressionChart = output.RegressionChart;

			DaysToExpire = output.DaysToExpire;
			OptionDateTime = output.OptionDateTime;

			m_ModelItems.UpdateData(output.ModelItems, UpdateModelContext.UpdateAll);
		}

		/// <summary>
		/// The context decides which side's model values UpdateData refreshes, and whether the
		/// calculator models from current premium values. Only UpdateCurrent sets that flag.
		/// </summary>
		private void UpdatePremium(UpdateModelContext context)
		{
			var input = new VolatilityPricingCalculatorInput
			{
				Tenor = SelectedTenor.TenorName,
				Symbol = SelectedSymbol.Symbol,
				Ask = Ask,
				Bid = Bid,
				Underlying = Underlying,
				CurrentSettings = CurrentSettings.Settings,
				ModifiedSettings = ModifiedSettings.Settings,
				ModelItems = m_ModelItems.Data,
				DaysToExpire = DaysToExpire,
				OptionDateTime = OptionDateTime,
				MinimumSpread = m_MinimumSpread,
				UseCurrentPremiumValuesForModel = context.UseCurrentPremiumValues
			};

			var output = m_Calculator.CalculatePremiums(input);

			CurrentPremiumTable = output.CurrentPremiumTable;
			ModifiedPremiumTable = output.ModifiedPremiumTable;
			SkewChart = output.SkewChart;
			Premium20Chart = output.PremiumChart20;
			Premium80Chart = output.PremiumChart80;
			RegressionChart = output.RegressionChart;

			m_ModelItems.UpdateData(output.ModelItems, context);
		}

		/// <summary>
		/// Returns true for any tab other than Settings, Premium and Change.
		/// </summary>
		private static bool ShouldSettingsHeaderBeColored(VolatilityPricingModelTab tab)
		{
			if ((tab == VolatilityPricingModelTab.Settings) ||
			    (tab == VolatilityPricingModelTab.Premium) ||
			    (tab == VolatilityPricingModelTab.Change))
			{
				return false;
			}

			return true;
		}

		//
		// Setup methods.
		//

		private static void SetupWindowTitle()
		{
		}

		/// <summary>
		/// Loads current prices and keeps the prices service. A zero mid, low or high price is
		/// replaced with 1.0. The low price becomes Bid and the high price becomes Ask.
		/// </summary>
		private void OnSymbolSelectedCore(SymbolData symbol)
		{
			m_EvtaTroTraderService.GetCompanySymbols();
			ICompanyPrices prices = m_EvtaTroTraderService.GetCurrentPrice(symbol.Symbol);
			m_Prices = m_EvtaTroTraderService.GetPricesService(symbol.Symbol);

			Underlying = prices.Prices.get_PriceData(PriceValueTypes.EBSMidPrice);
			// With a mid of 0.0, Underlying becomes 1.0, which is not above 10.0, so DoubleFormat
			// falls to five decimals.
			if (Underlying == 0.0)
			{
				Underlying = 1.0;
			}
			double lowPrice = prices.Prices.get_PriceData(PriceValueTypes.EBSLowPrice);
			if (lowPrice == 0.0)
			{
				lowPrice = 1.0;
			}
			Bid = lowPrice;
			double highPrice = prices.Prices.get_PriceData(PriceValueTypes.EBSHighPrice);
			if (highPrice == 0.0)
			{
				highPrice = 1.0;
			}
			Ask = highPrice;

			// For example, 105.3 gives two decimals and 1.0842 gives five.
			DoubleFormat = Underlying > 10.0 ? DoubleFormat.TwoDecimalPoints : DoubleFormat.FiveDecimalPoints;
			// Strike precision uses SelectedSymbol and SelectedTenor, not the symbol argument.
			// SelectedTenor must already be set, as OnSymbolSelected ensures by rebuilding tenors
			// first.
			int decimalPlaces = m_EvtaTroTraderService.FinancialDataFormats.GetStrikeDecimalPlaces(SelectedSymbol.Symbol, SelectedTenor.Value);
			StrikeFormat = FormatHelper.GetDoubleFormatForPrecision(decimalPlaces);

			// Both settings views get the underlying's format, not the strike format.
			m_ModifiedSettings.DoubleFormat = m_Format;
			m_CurrentSettings.DoubleFormat = m_Format;
		}

		/// <summary>
		/// The try/finally makes sure EndUpdateFromParentModel runs even if ChangeOriginalSettings
		/// throws, so the handler is not left suppressed.
		/// </summary>
		private void ResetOriginalSettings(Settings settings)
		{
			try
			{
				m_ModifiedSettings.BeginUpdateFromParentModel();

				m_ModifiedSettings.ChangeOriginalSettings(settings);
			}
			finally
			{
				m_ModifiedSettings.EndUpdateFromParentModel();
			}
		}

		private void ResetCurrentSettings(Settings settings)
		{
			try
			{
				m_CurrentSettings.BeginUpdateFromParentModel();

				m_CurrentSettings.Settings = settings;
			}
			finally
			{
				m_CurrentSettings.EndUpdateFromParentModel();
			}
		}

		/// <summary>
		/// Changes flagged as coming from this class are ignored; only user edits refresh the
		/// modified premiums.
		/// </summary>
		private void m_ModifiedSettings_SettingsInputChanged(object sender, SettingsInputChangedEventArgs e)
		{
			if (m_ModifiedSettings.IsUpdatingFromParentModel)
			{
				return;
			}

			UpdatePremium(UpdateModelContext.UpdateModified);
		}

		//
		// Fields - Private
		//

		private readonly IVolatilityPricingCalculator m_Calculator;
		private IPricesService m_Prices;
		private readonly SetupHelper m_SetupHelper;

		/// <summary>
		/// Starts in volatility mode until UpdateAll takes the mode from the calculator output.
		/// </summary>
		private VolatilityPricingModelMode m_ModelMode = VolatilityPricingModelMode.Volatility;
		private readonly ModelItemCollection m_ModelItems;

		private VolatilityPricingModelTab m_SelectedTab;

		private TenorData[] m_Tenors;
		private TenorData m_SelectedTenor;
		private double m_DaysToExpire;
		private double m_Underlying;
		private double m_MinimumSpread;
		private double m_StrikeIncrementOriginal;

		private readonly SettingsViewModel m_CurrentSettings;
		private readonly SettingsViewModel m_ModifiedSettings;

		private PremiumTable m_CurrentPremiumTable;
		private PremiumTable m_ModifiedPremiumTable;

		private SkewChart m_SkewChart;
		private PremiumChart m_Premium80Chart;
		private PremiumChart m_Premium20Chart;
		private RegressionChart m_RegressionChart;

		private int m_TopRowInCurrentPremiumTable;
		private int m_TopRowInModifiedPremiumTable;
		private int m_TopRowInCurrentChangeTable;
		private int m_TopRowInModifiedChangeTable;

		private VolatilityPricingModelStyle m_Style;
		private CommonStyle m_CommonStyle;

		private bool m_IsHeaderColored;

		private DoubleFormat m_Format;
		private DoubleFormat m_StrikeFormat;

		/// <summary>
		/// The constructor is private, so only the three static instances exist. UpdateAll
		/// refreshes both model values. UpdateCurrent refreshes current values and uses current
		/// premium values. UpdateModified refreshes only modified values.
		/// </summary>
		public class UpdateModelContext
		{
			private UpdateModelContext() { }

			public bool UseCurrentPremiumValues { get; private set; }
			public bool UpdateCurrentModelValue { get; private set; }
			public bool UpdateModifiedModelValue { get; private set; }

			public static readonly UpdateModelContext UpdateAll = new UpdateModelContext() { UpdateCurrentModelValue = true, UpdateModifiedModelValue = true };
			public static readonly UpdateModelContext UpdateCurrent = new UpdateModelContext() { UpdateCurrentModelValue = true, UseCurrentPremiumValues = true };
			public static readonly UpdateModelContext UpdateModified = new UpdateModelContext() { UpdateModifiedModelValue = true };
		}
	}
}
