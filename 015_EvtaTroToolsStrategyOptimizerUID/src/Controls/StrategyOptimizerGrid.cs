/*
 * Shows strategy optimizer results in a DevExpress grid whose columns are declared in the designer
 * part and bound by field name to the rows of a StrategyOptimizerTable. Setup must run first: it
 * stores the language service, subscribes to its culture changes (the subscription is removed in
 * Dispose), and gives each column a localized caption and a number format through GridHelper. The
 * DataSource setter then binds rows, and CustomColumnDisplayText turns tenor, strike and strategy
 * values into text. Strike text uses the format last passed to SetupStrikeFormating. A culture
 * change rewrites captions and repaints.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraGrid.Views.Base;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;
using EvtaTro.Tools.StrategyOptimizer.Model.Data;
using EvtaTro.Tools.StrategyOptimizer.View.Data;
using FormatHelper = EvtaTro.Tools.Common.UI.DevEx.Helpers.FormatHelper;

namespace EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls
{
    public partial class StrategyOptimizerGrid : UserControl
    {
        /// <summary>
        /// Wraps resultGridView and does all styling, sorting, captions and sizing; it is readonly
        /// and set once in the constructor.
        /// </summary>
        private readonly GridHelper m_GridHelper;
        /// <summary>
        /// Null until Setup runs; while null, tenor and strike cells keep the grid's default text.
        /// </summary>
        private ILanguageService m_LanguageService;
        /// <summary>
        /// Holds the format FormatStrike applies when it builds text for composite strike values,
        /// which is separate from the strike column's own format.
        /// </summary>
        private DoubleFormat m_StrikeDubleFormat;

        /// <summary>
        /// Write-only; it forwards the style to the helper.
        /// </summary>
        public GridStyle GridStyle
        {
            set
            {
                if (m_GridHelper == null)
                {
                    return;
                }
                m_GridHelper.GridStyle = value;
            }
        }

        /// <summary>
        /// Write-only; it forwards to the helper.
        /// </summary>
        public bool FocusedRowEnabled
        {
            set
            {
                if (m_GridHelper == null)
                {
                    return;
                }
                m_GridHelper.FocusedRowEnabled = value;
            }
        }

        public StrategyOptimizerTable DataSource
        {
            set
            {
                // A null table is ignored, so the previous binding stays in place.
                if (value == null)
                {
                    return;
                }
                // Columns find their values by FieldName, so the designer's field names must match
                // the row members.
                grResults.DataSource = value.Rows;
                // Widths are recomputed after binding so they fit the new content.
                m_GridHelper.AutoSizeColumns();
            }
        }

        public StrategyOptimizerGrid()
        {
            InitializeComponent();
            // Created after InitializeComponent because the helper needs the view that it builds.
            m_GridHelper = new GridHelper(resultGridView);
        }

        public void Setup(ILanguageService languageService, bool enableHotTracking)
        {
            try
            {
                m_LanguageService = languageService;

                if (m_LanguageService != null)
                {
                    // Removing before adding keeps a single subscription when Setup is called
                    // again with the same service.
                    m_LanguageService.CultureChanged -= m_LanguageService_CultureChanged;
                    m_LanguageService.CultureChanged += m_LanguageService_CultureChanged;
                }

                m_GridHelper.SetupGrid();
                m_GridHelper.IsHotTrackingEnabled = enableHotTracking;
                m_GridHelper.EnableSorting();

                // Each column gets a caption and then a format; the same keys are used again in
                // UpdateGridColumnCaption, so the two lists must change together.
                m_GridHelper.FormatColCaption(gridColumnQty, languageService.GetString("col.quantity"));
                m_GridHelper.SetupRegularGridColumn(gridColumnQty, DoubleFormat.Default);
                m_GridHelper.FormatColCaption(gridColumnStrategy, languageService.GetString("label.strategy.titlecase"));
                m_GridHelper.SetupRegularGridColumn(gridColumnStrategy, DoubleFormat.Default);
                m_GridHelper.FormatColCaption(gridColumnStrike, languageService.GetString("label.strike.or.strikes.titlecase"));
                m_GridHelper.SetupRegularGridColumn(gridColumnStrike, DoubleFormat.TwoDecimalDigits);
                m_GridHelper.FormatColCaption(gridColumnEntry, languageService.GetString("label.entry.titlecase"));
                m_GridHelper.SetupRegularGridColumn(gridColumnEntry, DoubleFormat.TwoDecimalDigits);
                m_GridHelper.FormatColCaption(gridColumnEntryCurrency, languageService.GetString("label.usd.entry.titlecase"));
                m_GridHelper.SetupRegularGridColumn(gridColumnEntryCurrency, DoubleFormat.Integer);
                m_GridHelper.FormatColCaption(gridColumnRoR, languageService.GetString("label.percent.ror.abbr.titlecase"));
                m_GridHelper.SetupRegularGridColumn(gridColumnRoR, DoubleFormat.Percent);
                m_GridHelper.FormatColCaption(gridColumnTenor, languageService.GetString("label.expiry.or.expiries.titlecase"));
                // No number format is given because tenor text comes from
                // CustomColumnDisplayTextTenor.
                m_GridHelper.SetupRegularGridColumn(gridColumnTenor);
                m_GridHelper.FormatColCaption(gridColumnExitCurrency, languageService.GetString("label.usd.exit.titlecase"));
                m_GridHelper.SetupRegularGridColumn(gridColumnExitCurrency, DoubleFormat.Integer);
                m_GridHelper.FormatColCaption(gridColumnExit, languageService.GetString("label.exit.titlecase"));
                m_GridHelper.SetupRegularGridColumn(gridColumnExit, DoubleFormat.FiveDecimalDigits);
                m_GridHelper.FormatColCaption(gridColumnPL, languageService.GetString("label.profit.and.loss.abbr.titlecase"));
                m_GridHelper.SetupRegularGridColumn(gridColumnPL, DoubleFormat.TwoDecimalDigits);
                m_GridHelper.FormatColCaption(gridColumnPLCurrency, languageService.GetString("label.usd.profit.and.loss.abbr.titlecase"));
                m_GridHelper.SetupRegularGridColumn(gridColumnPLCurrency, DoubleFormat.Integer);
                m_GridHelper.FormatColCaption(gridColumnRiskCurrency, languageService.GetString("label.usd.risk.titlecase"));
                m_GridHelper.SetupRegularGridColumn(gridColumnRiskCurrency, DoubleFormat.Integer);

                // Sizing is done last so that the new captions count toward column widths.
                m_GridHelper.AutoSizeColumns();
            }
            catch( Exception exception )
            {
                // Any failure is logged and not rethrown, so columns after the failing step stay
                // unconfigured.
                LoggingService.Instance.Log(exception);
            }
        }

        /// <summary>
        /// Replaces the formats Setup gave to Entry, Exit and PL only; the currency columns keep
        /// their Integer format.
        /// </summary>
        public void SetupFormating(DoubleFormat doubleFormat)
        {
            m_GridHelper.SetColumnFormating(gridColumnEntry, doubleFormat);
            m_GridHelper.SetColumnFormating(gridColumnExit, doubleFormat);
            m_GridHelper.SetColumnFormating(gridColumnPL, doubleFormat);
        }

        public void SetupStrikeFormating(DoubleFormat strikeFormat)
        {
            // Stored because composite strike text is built by FormatStrike, which reads this
            // field and not the column format.
            m_StrikeDubleFormat = strikeFormat;

            m_GridHelper.SetColumnFormating(gridColumnStrike, strikeFormat);
        }

        /// <summary>
        /// A data source index: the focused row handle is mapped through the view, so a sorted grid
        /// still names the same result.
        /// </summary>
        public int FocusedRowIndex
        {
            get
            {
                return resultGridView.GetDataSourceRowIndex(resultGridView.FocusedRowHandle);
            }

            set
            {
                try
                {
                    // The update is batched so that changing focus repaints once; finally makes
                    // sure EndUpdate runs even if the assignment throws.
                    resultGridView.BeginUpdate();
                    // GetRowHandle turns a data source index into the row's handle in the current
                    // sort. For example, if data row 0 is shown fourth after sorting, setting 0
                    // focuses that fourth row.
                    resultGridView.FocusedRowHandle = resultGridView.GetRowHandle(value);
                }
                finally
                {
                    resultGridView.EndUpdate();
                }
            }
        }

        /// <summary>
        /// Handlers are attached straight to the view, so their arguments carry row handles;
        /// FocusedRowIndex turns the focused handle into a data source index.
        /// </summary>
        public event FocusedRowChangedEventHandler FocusedRowChanged
        {
            add
            {
                resultGridView.FocusedRowChanged += value;
            }

            remove
            {
                resultGridView.FocusedRowChanged -= value;
            }
        }

        #region Events

        private void resultGridView_CustomColumnDisplayText(object sender, CustomColumnDisplayTextEventArgs e)
        {
            // Each check matches a single column. Columns not checked here keep the text produced
            // by their format.
            if (e.Column == gridColumnTenor)
            {
                CustomColumnDisplayTextTenor(e);
            }

            if (e.Column == gridColumnStrike)
            {
                CustomColumnDisplayTextStrike(e);
            }

            if (e.Column == gridColumnStrategy)
            {
                // The cell value is cast straight to StrategyType. StrategyData then builds the
                // grid text through the language service.
                StrategyType strategyType = (StrategyType)e.Value;
                e.DisplayText = new StrategyData(strategyType, m_LanguageService).GetValueForGrid();
            }
        }

        private void CustomColumnDisplayTextTenor(CustomColumnDisplayTextEventArgs e)
        {
            if (m_LanguageService == null)
            {
                return;
            }

            // Values that are not a CompositeTenor keep the default text.
            var compositeTenor = e.Value as CompositeTenor;

            if (compositeTenor == null)
            {
                return;
            }

            if (compositeTenor.ValueType == CompositeValueType.PLUS_MINUS)
            {
                // Plus and minus tenors are shown signed. For example, PlusValue 1 and MinusValue
                // 2 are shown as "+1/-2".
                e.DisplayText = string.Format( "+{0}/-{1}", compositeTenor.PlusValue, compositeTenor.MinusValue );
            }
            else
            {
                // Any other value type shows BasicValue as it is.
                e.DisplayText = compositeTenor.BasicValue;
            }
        }

        private void CustomColumnDisplayTextStrike(CustomColumnDisplayTextEventArgs e)
        {
            if (m_LanguageService == null)
            {
                return;
            }

            // Values that are not a CompositeStrike keep the default text.
            var compositeStrike = e.Value as CompositeStrike;

            if (compositeStrike == null)
            {
                return;
            }

            if (compositeStrike.ValueType == CompositeValueType.PLUS_MINUS)
            {
                // Both sides go through FormatStrike and are joined as "+plus/-minus".
                e.DisplayText = string.Format("+{0}/-{1}", FormatStrike(compositeStrike.PlusValue), FormatStrike(compositeStrike.MinusValue));
            }
            else if (compositeStrike.ValueType == CompositeValueType.DOUBLE_PAIR)
            {
                // A DOUBLE_PAIR is shown as "left/right" with no signs.
                e.DisplayText = string.Format("{0}/{1}", FormatStrike(compositeStrike.LeftValue), FormatStrike(compositeStrike.RightValue));
            }
            else
            {
                // Any other value type formats the single BasicValue.
                e.DisplayText = FormatStrike(compositeStrike.BasicValue);
            }
        }

        private string FormatStrike(double strike)
        {
            // Uses the format set by SetupStrikeFormating, so strike text follows that call and
            // not the column's TwoDecimalDigits from Setup.
            return FormatHelper.FormatDouble(strike, m_StrikeDubleFormat);
        }

        #endregion

        #region Localization

        /// <summary>
        /// Only captions are rewritten here; formats and widths stay as they are.
        /// </summary>
        private void UpdateGridColumnCaption()
        {
            gridColumnQty.Caption = m_LanguageService.GetString("col.quantity");
            gridColumnStrategy.Caption = m_LanguageService.GetString("label.strategy.titlecase");
            gridColumnStrike.Caption = m_LanguageService.GetString("label.strike.or.strikes.titlecase");
            gridColumnEntry.Caption = m_LanguageService.GetString("label.entry.titlecase");
            gridColumnEntryCurrency.Caption = m_LanguageService.GetString("label.usd.entry.titlecase");
            gridColumnRoR.Caption = m_LanguageService.GetString("label.percent.ror.abbr.titlecase");
            gridColumnTenor.Caption = m_LanguageService.GetString("label.expiry.or.expiries.titlecase");
            gridColumnExitCurrency.Caption = m_LanguageService.GetString("label.usd.exit.titlecase");
            gridColumnExit.Caption = m_LanguageService.GetString("label.exit.titlecase");
            gridColumnPL.Caption = m_LanguageService.GetString("label.profit.and.loss.abbr.titlecase");
            gridColumnPLCurrency.Caption = m_LanguageService.GetString("label.usd.profit.and.loss.abbr.titlecase");
            gridColumnRiskCurrency.Caption = m_LanguageService.GetString("label.usd.risk.titlecase");
        }

        /// <summary>
        /// Runs only after Setup has subscribed, so m_LanguageService is set here.
        /// </summary>
        private void m_LanguageService_CultureChanged(object sender, EventArgs e)
        {
            UpdateGridColumnCaption();
            // Repainting shows the new captions and runs the display text handlers again, so
            // strategy names are rebuilt through the language service.
            Refresh();
        }

        #endregion
    }
}
