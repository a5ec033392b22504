/*
 * Shows option premiums in a banded DevExpress grid with a strike band, two alternative volatility
 * bands, and call and put bands holding bid, midpoint, change and ask columns. The Mode property
 * chooses which of these bands and columns are visible. Setup builds a GridHelper that applies the
 * grid style, per-column number formats and a PremiumGridPainter for marked cells. MarkedRows,
 * MarkedCellColor, ResetStyle and both format-changing methods all go through that helper, so
 * Setup has to run before them. A language service supplies the header captions and re-applies
 * them whenever its culture changes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;

using DevExpress.XtraCharts;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views;
using DevExpress.XtraGrid.Views.BandedGrid;
using DevExpress.XtraGrid.Views.Grid;

using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Services.Language;

namespace EvtaTro.Tools.VolatilityPricingModel.UI.DevEx.Controls
{
	public class VolatilityPricingPremiumGrid : XtraUserControl
	{
		#region Private
		/// <summary>
		/// Starting mode; the constructor assigns the same value through Mode so UpdateMode also
		/// runs.
		/// </summary>
		VolatilityPricingPremiumGridMode m_Mode = VolatilityPricingPremiumGridMode.PremiumTabCurrentAndModified;
		/// <summary>
		/// Created in Setup and null until then; every member that touches it depends on Setup
		/// having run first.
		/// </summary>
		GridHelper m_GridHelper;
		#endregion

		#region Properties
		public GridView GridView
		{
			get { return premiumGridView; }
		}

		public object DataSource 
		{
			set 
			{
				// Remembers the first visible row before rebinding and restores it afterwards, so
				// refreshing the data does not scroll the grid back to the top.
				var previousRow = premiumGridView.TopRowIndex;
				premiumGridControl.DataSource = value;
				premiumGridView.TopRowIndex = previousRow;
			} 
		}

		public VolatilityPricingPremiumGridMode Mode
		{
			get { return m_Mode; }
			// Each assignment re-applies band and column visibility at once, even when the value
			// is unchanged.
			set 
			{
				m_Mode = value;
				UpdateMode();
			}
		}

		/// <summary>
		/// Row indexes are handed to the helper, which decides how they are highlighted.
		/// </summary>
		public int[] MarkedRows
		{ set { m_GridHelper.MarkedRows = value; } }
		public ILanguageService LanguageService { 
			// Captions are read from the service as soon as it is assigned.
			set { 
				m_languageService = value;
				SetupGridCaptionsFromStrings();
				if (m_languageService != null)
				{
                    // Removing the handler before adding it keeps it attached only once when the
                    // same service is assigned again.
                    m_languageService.CultureChanged -= m_languageService_CultureChanged;
					m_languageService.CultureChanged += m_languageService_CultureChanged;
				}
			}
		}

        /// <summary>
        /// Re-reads every caption in the new culture and repaints so the headers update straight
        /// away.
        /// </summary>
        void m_languageService_CultureChanged(object sender, EventArgs e)
        {
            SetupGridCaptionsFromStrings();
            this.Refresh();
        }

		/// <summary>
		/// Reads and writes the painter that Setup installs on the helper.
		/// </summary>
		public Color MarkedCellColor
		{
			get { return m_GridHelper.Painter.CellColor; }
			set { m_GridHelper.Painter.CellColor = value; }
		}
		#endregion

		#region Life cycle
		public VolatilityPricingPremiumGrid()
		{
			InitializeComponent();
			// Goes through the property rather than the field so UpdateMode runs and the initial
			// visibility matches the default mode before the columns are best-fitted.
			Mode = VolatilityPricingPremiumGridMode.PremiumTabCurrentAndModified;
			premiumGridView.BestFitColumns();
		}

		/// <summary>
		/// Steps run in order: create the helper, set up the grid, format the columns, align the
		/// strike cells, install the painter. Any exception is logged and swallowed, so a failure
		/// leaves whatever steps had already completed.
		/// </summary>
		public void Setup(GridStyle gridStyle)
		{
			try
			{
				m_GridHelper = new GridHelper(premiumGridView, gridStyle);
				m_GridHelper.SetupGrid();

				// Strike is set up as the caption column; the others are regular. Volatility
				// columns use the exponent format and price columns five digits.
				m_GridHelper.SetupCaptionGridColumn(gridColumnStrike, DoubleFormat.Fx5Digits);
				m_GridHelper.SetupRegularGridColumn(gridColumnVolatility, DoubleFormat.NDigitsWithExponent);

				m_GridHelper.SetupRegularGridColumn(gridColumnCallsBid, DoubleFormat.Fx5Digits);
				m_GridHelper.SetupRegularGridColumn(gridColumnCallsAsk, DoubleFormat.Fx5Digits);
				m_GridHelper.SetupRegularGridColumn(gridColumnPutsBid, DoubleFormat.Fx5Digits);
				m_GridHelper.SetupRegularGridColumn(gridColumnPutsAsk, DoubleFormat.Fx5Digits);
				
				m_GridHelper.SetupRegularGridColumn(gridColumnPutsMid, DoubleFormat.Fx5Digits);
				m_GridHelper.SetupRegularGridColumn(gridColumnCallsMid, DoubleFormat.Fx5Digits);

				m_GridHelper.SetupRegularGridColumn(gridColumnVolatilityChange, DoubleFormat.NDigitsWithExponent);
				m_GridHelper.SetupRegularGridColumn(gridColumnVolatilityMid, DoubleFormat.NDigitsWithExponent);
				m_GridHelper.SetupRegularGridColumn(gridColumnCallsChange, DoubleFormat.Fx5Digits);
				m_GridHelper.SetupRegularGridColumn(gridColumnPutsChange, DoubleFormat.Fx5Digits);

				m_GridHelper.SetupCellAlingnment(gridColumnStrike,
					DevExpress.Utils.HorzAlignment.Center);
				
				// The painter is told which columns are the strike column and the three change
				// columns; this replaces any painter the helper already had.
				m_GridHelper.Painter = new PremiumGridPainter()
					{
						ColCallsChange = gridColumnCallsChange,
						ColPutsChange = gridColumnPutsChange,
						ColVolChange = gridColumnVolatilityChange,
						ColStrike = gridColumnStrike
					};
			}
			catch (System.Exception exception)
			{
				LoggingService.Instance.Log(exception);
			}
		}

		public void ResetStyle(GridStyle gridStyle)
		{
			// Only the style is swapped on the existing helper; column formats are left as they
			// are.
			m_GridHelper.GridStyle = gridStyle;
		}

		/// <summary>
		/// Calls and puts share the bid and ask keys, and all three change columns share one key,
		/// so a single translation covers each pair or group.
		/// </summary>
		private void SetupGridCaptionsFromStrings()
		{
			gridBandVolatilityEx.Caption = m_languageService.GetString("label.volatility.titlecase");
			gridBandCalls.Caption = m_languageService.GetString("lbl.calls");
			gridBandPuts.Caption = m_languageService.GetString("lbl.puts");
			gridColumnStrike.Caption = m_languageService.GetString("label.strike.price.titlecase");
			gridColumnVolatility.Caption = m_languageService.GetString("label.volatility.titlecase");
			gridColumnCallsBid.Caption = m_languageService.GetString("lbl.bid");
			gridColumnCallsAsk.Caption = m_languageService.GetString("lbl.ask");
			gridColumnPutsBid.Caption = m_languageService.GetString("lbl.bid");
			gridColumnPutsAsk.Caption = m_languageService.GetString("lbl.ask");
			gridColumnPutsMid.Caption = m_languageService.GetString("label.midpoint.titlecase");
			gridColumnCallsMid.Caption = m_languageService.GetString("label.midpoint.titlecase");
			gridColumnVolatilityChange.Caption = m_languageService.GetString("lbl.chg");
			gridColumnVolatilityMid.Caption = m_languageService.GetString("label.midpoint.titlecase");
			gridColumnCallsChange.Caption = m_languageService.GetString("lbl.chg");
			gridColumnPutsChange.Caption = m_languageService.GetString("lbl.chg");
		}

		/// <summary>
		/// The strike band is never touched, so it is always visible, and exactly one of the two
		/// volatility bands is shown. The mid and change volatility columns are not toggled one by
		/// one; they appear and disappear with their band. A mode value not listed here changes
		/// nothing.
		/// </summary>
		private void UpdateMode()
		{
			switch (m_Mode)
			{
				// Quote view: bid and ask only, with the plain volatility column.
				case VolatilityPricingPremiumGridMode.PremiumTabCurrentAndModified :
					gridBandVolatility.Visible = true;
					gridBandVolatilityEx.Visible = false;

					gridColumnCallsAsk.Visible = true;
					gridColumnCallsBid.Visible = true;

					gridColumnPutsAsk.Visible = true;
					gridColumnPutsBid.Visible = true;

					gridColumnCallsMid.Visible = false;
					gridColumnPutsMid.Visible = false;
					gridColumnCallsChange.Visible = false;
					gridColumnPutsChange.Visible = false;
					break;
				// Midpoints only, with the plain volatility column.
				case VolatilityPricingPremiumGridMode.ChangeTabCurrent :
					gridBandVolatility.Visible = true;
					gridBandVolatilityEx.Visible = false;

					gridColumnCallsAsk.Visible = false;
					gridColumnCallsBid.Visible = false;

					gridColumnPutsAsk.Visible = false;
					gridColumnPutsBid.Visible = false;

					gridColumnCallsMid.Visible = true;
					gridColumnCallsChange.Visible = false;
					gridColumnPutsChange.Visible = false;
					gridColumnPutsMid.Visible = true;
					break;
				// Midpoints plus change columns, with the volatility band that holds the midpoint
				// and change columns.
				case VolatilityPricingPremiumGridMode.ChangeTabModified :
					gridBandVolatility.Visible = false;
					gridBandVolatilityEx.Visible = true;

					gridColumnCallsAsk.Visible = false;
					gridColumnCallsBid.Visible = false;

					gridColumnPutsAsk.Visible = false;
					gridColumnPutsBid.Visible = false;

					gridColumnCallsMid.Visible = true;
					gridColumnPutsMid.Visible = true;
					gridColumnCallsChange.Visible = true;
					gridColumnPutsChange.Visible = true;
					break;
			}
		}

        /// <summary>
        /// Only the bid, ask and midpoint price columns change; the change and volatility columns
        /// keep the formats set in Setup.
        /// </summary>
        public void ChangeNonStrikeColumnsFormat(DoubleFormat doubleFormat)
		{
			m_GridHelper.SetColumnFormating(gridColumnCallsBid,doubleFormat);
			m_GridHelper.SetColumnFormating(gridColumnPutsBid,doubleFormat);
			m_GridHelper.SetColumnFormating(gridColumnCallsAsk,doubleFormat);
			m_GridHelper.SetColumnFormating(gridColumnPutsAsk,doubleFormat);
			
			m_GridHelper.SetColumnFormating(gridColumnCallsMid,doubleFormat);
			m_GridHelper.SetColumnFormating(gridColumnPutsMid,doubleFormat);
		}

		public void ChangeStrikeColumnFormat(DoubleFormat strikeFormat)
		{
			m_GridHelper.SetColumnFormating(gridColumnStrike, strikeFormat);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
				// Detaching the handler stops the service from keeping a reference to this control
				// after disposal.
				if ( m_languageService != null )
				{
                    m_languageService.CultureChanged -= m_languageService_CultureChanged;
				}
			}
			base.Dispose(disposing);
		}
		#endregion

		#region Visual components
		private IContainer components;
		private DevExpress.XtraGrid.GridControl premiumGridControl;
		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridView premiumGridView;

		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn gridColumnCallsBid;
		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn gridColumnCallsAsk;
		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn gridColumnPutsBid;
		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn gridColumnPutsAsk;
		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn gridColumnStrike;
		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn gridColumnVolatility;
		
		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn gridColumnCallsMid;
		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn gridColumnPutsMid;
		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn gridColumnVolatilityMid;
		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn gridColumnVolatilityChange;
		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn gridColumnCallsChange;
		private DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn gridColumnPutsChange;

		/// <summary>
		/// The only band that UpdateMode never hides.
		/// </summary>
		private DevExpress.XtraGrid.Views.BandedGrid.GridBand gridBandStrikePrice;
		private DevExpress.XtraGrid.Views.BandedGrid.GridBand gridBandVolatility;
		private DevExpress.XtraGrid.Views.BandedGrid.GridBand gridBandVolatilityEx;
		private DevExpress.XtraGrid.Views.BandedGrid.GridBand gridBandCalls;
		private DevExpress.XtraGrid.Views.BandedGrid.GridBand gridBandPuts;
		/// <summary>
		/// Assigned only through the LanguageService setter.
		/// </summary>
		private ILanguageService m_languageService;

		// ReSharper disable InconsistentNaming
		private void InitializeComponent()
		{
			this.premiumGridControl = new DevExpress.XtraGrid.GridControl();
			this.premiumGridView = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridView();
			this.gridBandStrikePrice = new DevExpress.XtraGrid.Views.BandedGrid.GridBand();
			this.gridColumnStrike = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
			this.gridBandVolatility = new DevExpress.XtraGrid.Views.BandedGrid.GridBand();
			this.gridColumnVolatility = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
			this.gridBandVolatilityEx = new DevExpress.XtraGrid.Views.BandedGrid.GridBand();
			this.gridColumnVolatilityMid = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
			this.gridColumnVolatilityChange = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
			this.gridBandCalls = new DevExpress.XtraGrid.Views.BandedGrid.GridBand();
			this.gridColumnCallsBid = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
			this.gridColumnCallsMid = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
			this.gridColumnCallsChange = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
			this.gridColumnCallsAsk = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
			this.gridBandPuts = new DevExpress.XtraGrid.Views.BandedGrid.GridBand();
			this.gridColumnPutsBid = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
			this.gridColumnPutsMid = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
			this.gridColumnPutsChange = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
			this.gridColumnPutsAsk = new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn();
			((System.ComponentModel.ISupportInitialize)(this.premiumGridControl)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.premiumGridView)).BeginInit();
			this.SuspendLayout();
			// 
			// premiumGridControl
			// 
			this.premiumGridControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.premiumGridControl.Location = new System.Drawing.Point(0, 0);
			this.premiumGridControl.MainView = this.premiumGridView;
			this.premiumGridControl.Name = "premiumGridControl";
			this.premiumGridControl.Size = new System.Drawing.Size(464, 438);
			this.premiumGridControl.TabIndex = 0;
			this.premiumGridControl.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.premiumGridView});
			// 
			// premiumGridView
			// 
			this.premiumGridView.Appearance.BandPanel.Options.UseTextOptions = true;
			this.premiumGridView.Appearance.BandPanel.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.premiumGridView.Appearance.HeaderPanel.Options.UseTextOptions = true;
			this.premiumGridView.Appearance.HeaderPanel.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.premiumGridView.Bands.AddRange(new DevExpress.XtraGrid.Views.BandedGrid.GridBand[] {
            this.gridBandStrikePrice,
            this.gridBandVolatility,
            this.gridBandVolatilityEx,
            this.gridBandCalls,
            this.gridBandPuts});
			this.premiumGridView.BestFitMaxRowCount = 0;
			this.premiumGridView.Columns.AddRange(new DevExpress.XtraGrid.Views.BandedGrid.BandedGridColumn[] {
            this.gridColumnCallsBid,
            this.gridColumnCallsAsk,
            this.gridColumnPutsBid,
            this.gridColumnPutsAsk,
            this.gridColumnStrike,
            this.gridColumnVolatility,
            this.gridColumnCallsMid,
            this.gridColumnPutsMid,
            this.gridColumnVolatilityMid,
            this.gridColumnVolatilityChange,
            this.gridColumnCallsChange,
            this.gridColumnPutsChange});
			this.premiumGridView.OptionsView.ShowGroupPanel = false;
			this.premiumGridView.GridControl = this.premiumGridControl;
			this.premiumGridView.Name = "premiumGridView";
			// 
			// gridBandStrikePrice
			// 
			this.gridBandStrikePrice.AppearanceHeader.Options.UseTextOptions = true;
			this.gridBandStrikePrice.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridBandStrikePrice.Columns.Add(this.gridColumnStrike);
			this.gridBandStrikePrice.MinWidth = 25;
			this.gridBandStrikePrice.Name = "gridBandStrikePrice";
			this.gridBandStrikePrice.Width = 42;
			// 
			// gridColumnStrike
			// 
			this.gridColumnStrike.AppearanceHeader.Options.UseTextOptions = true;
			this.gridColumnStrike.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridColumnStrike.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridColumnStrike.AutoFillDown = true;
			this.gridColumnStrike.Caption = "Strike Price";
			this.gridColumnStrike.FieldName = "Strike";
			this.gridColumnStrike.Name = "gridColumnStrike";
			this.gridColumnStrike.Visible = true;
			this.gridColumnStrike.Width = 42;
			// 
			// gridBandVolatility
			// 
			this.gridBandVolatility.Columns.Add(this.gridColumnVolatility);
			this.gridBandVolatility.Name = "gridBandVolatility";
			this.gridBandVolatility.Width = 39;
			// 
			// gridColumnVolatility
			// 
			this.gridColumnVolatility.AppearanceHeader.Options.UseTextOptions = true;
			this.gridColumnVolatility.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridColumnVolatility.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridColumnVolatility.Caption = "Volatility";
			this.gridColumnVolatility.FieldName = "Volatility";
			this.gridColumnVolatility.Name = "gridColumnVolatility";
			this.gridColumnVolatility.Visible = true;
			this.gridColumnVolatility.Width = 39;
			// 
			// gridBandVolatilityEx
			// 
			this.gridBandVolatilityEx.AppearanceHeader.Options.UseTextOptions = true;
			this.gridBandVolatilityEx.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridBandVolatilityEx.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridBandVolatilityEx.Caption = "Volatility";
			this.gridBandVolatilityEx.Columns.Add(this.gridColumnVolatilityMid);
			this.gridBandVolatilityEx.Columns.Add(this.gridColumnVolatilityChange);
			this.gridBandVolatilityEx.Name = "gridBandVolatilityEx";
			this.gridBandVolatilityEx.Width = 102;
			// 
			// gridColumnVolatilityMid
			// 
			this.gridColumnVolatilityMid.AppearanceHeader.Options.UseTextOptions = true;
			this.gridColumnVolatilityMid.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridColumnVolatilityMid.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridColumnVolatilityMid.AutoFillDown = true;
			this.gridColumnVolatilityMid.Caption = "Midpoint";
			this.gridColumnVolatilityMid.FieldName = "VolatilityMidpoint";
			this.gridColumnVolatilityMid.Name = "gridColumnVolatilityMid";
			this.gridColumnVolatilityMid.Visible = true;
			this.gridColumnVolatilityMid.Width = 50;
			// 
			// gridColumnVolatilityChange
			// 
			this.gridColumnVolatilityChange.AppearanceHeader.Options.UseTextOptions = true;
			this.gridColumnVolatilityChange.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridColumnVolatilityChange.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridColumnVolatilityChange.Caption = "Change";
			this.gridColumnVolatilityChange.FieldName = "VolatilityChange";
			this.gridColumnVolatilityChange.Name = "gridColumnVolatilityChange";
			this.gridColumnVolatilityChange.Visible = true;
			this.gridColumnVolatilityChange.Width = 52;
			// 
			// gridBandCalls
			// 
			this.gridBandCalls.AppearanceHeader.Options.UseTextOptions = true;
			this.gridBandCalls.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridBandCalls.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridBandCalls.Caption = "Calls";
			this.gridBandCalls.Columns.Add(this.gridColumnCallsBid);
			this.gridBandCalls.Columns.Add(this.gridColumnCallsMid);
			this.gridBandCalls.Columns.Add(this.gridColumnCallsChange);
			this.gridBandCalls.Columns.Add(this.gridColumnCallsAsk);
			this.gridBandCalls.Name = "gridBandCalls";
			this.gridBandCalls.Width = 153;
			// 
			// gridColumnCallsBid
			// 
			this.gridColumnCallsBid.AppearanceHeader.Options.UseTextOptions = true;
			this.gridColumnCallsBid.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridColumnCallsBid.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridColumnCallsBid.Caption = "Bid";
			this.gridColumnCallsBid.FieldName = "CallsBid";
			this.gridColumnCallsBid.Name = "gridColumnCallsBid";
			this.gridColumnCallsBid.Visible = true;
			this.gridColumnCallsBid.Width = 35;
			// 
			// gridColumnCallsMid
			// 
			this.gridColumnCallsMid.AppearanceHeader.Options.UseTextOptions = true;
			this.gridColumnCallsMid.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridColumnCallsMid.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridColumnCallsMid.AutoFillDown = true;
			this.gridColumnCallsMid.Caption = "Midpoint";
			this.gridColumnCallsMid.FieldName = "CallsMid";
			this.gridColumnCallsMid.Name = "gridColumnCallsMid";
			this.gridColumnCallsMid.Visible = true;
			this.gridColumnCallsMid.Width = 35;
			// 
			// gridColumnCallsChange
			// 
			this.gridColumnCallsChange.AppearanceHeader.Options.UseTextOptions = true;
			this.gridColumnCallsChange.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridColumnCallsChange.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridColumnCallsChange.Caption = "Change";
			this.gridColumnCallsChange.FieldName = "CallsChange";
			this.gridColumnCallsChange.Name = "gridColumnCallsChange";
			this.gridColumnCallsChange.Visible = true;
			this.gridColumnCallsChange.Width = 45;
			// 
			// gridColumnCallsAsk
			// 
			this.gridColumnCallsAsk.AppearanceHeader.Options.UseTextOptions = true;
			this.gridColumnCallsAsk.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridColumnCallsAsk.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridColumnCallsAsk.Caption = "Ask";
			this.gridColumnCallsAsk.FieldName = "CallsAsk";
			this.gridColumnCallsAsk.Name = "gridColumnCallsAsk";
			this.gridColumnCallsAsk.Visible = true;
			this.gridColumnCallsAsk.Width = 38;
			// 
			// gridBandPuts
			// 
			this.gridBandPuts.AppearanceHeader.Options.UseTextOptions = true;
			this.gridBandPuts.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridBandPuts.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridBandPuts.Caption = "Puts";
			this.gridBandPuts.Columns.Add(this.gridColumnPutsBid);
			this.gridBandPuts.Columns.Add(this.gridColumnPutsMid);
			this.gridBandPuts.Columns.Add(this.gridColumnPutsChange);
			this.gridBandPuts.Columns.Add(this.gridColumnPutsAsk);
			this.gridBandPuts.Name = "gridBandPuts";
			this.gridBandPuts.Width = 153;
			// 
			// gridColumnPutsBid
			// 
			this.gridColumnPutsBid.AppearanceHeader.Options.UseTextOptions = true;
			this.gridColumnPutsBid.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridColumnPutsBid.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridColumnPutsBid.Caption = "Bid";
			this.gridColumnPutsBid.FieldName = "PutsBid";
			this.gridColumnPutsBid.Name = "gridColumnPutsBid";
			this.gridColumnPutsBid.Visible = true;
            this.gridColumnPutsBid.Width = 34;
			// 
			// gridColumnPutsMid
			// 
			this.gridColumnPutsMid.AppearanceHeader.Options.UseTextOptions = true;
			this.gridColumnPutsMid.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridColumnPutsMid.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridColumnPutsMid.AutoFillDown = true;
			this.gridColumnPutsMid.Caption = "Midpoint";
			this.gridColumnPutsMid.FieldName = "PutsMid";
			this.gridColumnPutsMid.Name = "gridColumnPutsMid";
			this.gridColumnPutsMid.Visible = true;
			this.gridColumnPutsMid.Width = 34;
			// 
			// gridColumnPutsChange
			// 
			this.gridColumnPutsChange.AppearanceHeader.Options.UseTextOptions = true;
			this.gridColumnPutsChange.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridColumnPutsChange.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridColumnPutsChange.Caption = "Change";
			this.gridColumnPutsChange.FieldName = "PutsChange";
			this.gridColumnPutsChange.Name = "gridColumnPutsChange";
			this.gridColumnPutsChange.Visible = true;
			this.gridColumnPutsChange.Width = 48;
			// 
			// gridColumnPutsAsk
			// 
			this.gridColumnPutsAsk.AppearanceHeader.Options.UseTextOptions = true;
			this.gridColumnPutsAsk.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
			this.gridColumnPutsAsk.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None;
			this.gridColumnPutsAsk.Caption = "Ask";
			this.gridColumnPutsAsk.FieldName = "PutsAsk";
			this.gridColumnPutsAsk.Name = "gridColumnPutsAsk";
			this.gridColumnPutsAsk.Visible = true;
			this.gridColumnPutsAsk.Width = 37;
			// 
			// VolatilityPricingPremiumGrid
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.premiumGridControl);
			this.Name = "VolatilityPricingPremiumGrid";
			this.Size = new System.Drawing.Size(464, 438);
			((System.ComponentModel.ISupportInitialize)(this.premiumGridControl)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.premiumGridView)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
