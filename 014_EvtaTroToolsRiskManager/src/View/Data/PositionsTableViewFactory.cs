/*
 * Builds PositionsTableView objects with the summary rows each screen needs, and keeps them in
 * step with the language and the symbol precision. Colours and the language service are static
 * settings written through setter-only properties. The language service must be assigned before
 * any Create call or localization update, because every summary reads its header text from it.
 * Colours are copied into each summary when it is created, so later colour changes affect only
 * views built afterwards.
 */
using System.Drawing;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public static class PositionsTableViewFactory
    {
        /// <summary>
        /// Each summary colour stays black until its setter is called.
        /// </summary>
        static Color m_ColorActual = Color.Black;
        static Color m_ColorCombined = Color.Black;
        static Color m_ColorSimulated = Color.Black;
        /// <summary>
        /// Null until assigned; calling GetString on it while null throws a NullReferenceException.
        /// </summary>
        static ILanguageService m_LanguageService;

        public static Color ColorActual { set { m_ColorActual = value; } }
        public static Color ColorCombined { set { m_ColorCombined = value; } }
        public static Color ColorSimulated { set { m_ColorSimulated = value; } }
        public static ILanguageService LanguageService { set { m_LanguageService = value; } }

        /// <summary>
        /// Creates the actual total only, plus positionsCount empty rows. Its Count stays null, so
        /// the header has no number until Resize runs.
        /// </summary>
        public static PositionsTableView CreateActual(int positionsCount)
        {
            var tableView = new PositionsTableView()
                                {
                                    ActualTotal = CreateActualSummary()
                                };
            CreateTableData(tableView, positionsCount);
            return tableView;
        }

        /// <summary>
        /// Creates the simulated and combined totals but no actual total. The simulated summary
        /// shows blank theta and vega, and no header here gets a count from Resize.
        /// </summary>
        public static PositionsTableView CreateSimulated(int positionsCount)
        {
            var tableView = new PositionsTableView()
                                {
                                    SimulatedTotal = CreateSimulatedSummary(),
                                    CombinedTotal = CreateCombinedSummary()
                                };                   
            CreateTableData(tableView, positionsCount);
            return tableView;
        }

        /// <summary>
        /// Creates all three summaries and an empty table with no rows, to be filled or resized
        /// later.
        /// </summary>
        public static PositionsTableView CreateCurrent()
        {
            var tableView = new PositionsTableView()
                                {
                                    ActualTotal = CreateActualSummary(),
                                    CombinedTotal = CreateCombinedSummary(),
                                    SimulatedTotal = CreateSimulatedSummary(),
                                    TableData = new PositionsTable()
                                };
            return tableView;
        }

        /// <summary>
        /// Returns a view of the same shape as CreateCurrent, built as a separate object on each
        /// call.
        /// </summary>
        public static PositionsTableView CreateModified()
        {
            var tableView = new PositionsTableView()
                                {
                                    ActualTotal = CreateActualSummary(),
                                    CombinedTotal = CreateCombinedSummary(),
                                    SimulatedTotal = CreateSimulatedSummary(),                                    
                                    TableData = new PositionsTable()
                                };
            return tableView;
        }

        /// <summary>
        /// Re-reads the header prefixes after a language change. Count is left alone, so a header
        /// keeps its "(n)" suffix, and a null view is ignored.
        /// </summary>
        public static void UpdatePositionsTableViewLocalization(PositionsTableView tableView)
        {
            if (tableView != null)
            {
                if (tableView.ActualTotal != null)
                {
                    tableView.ActualTotal.HeaderPrefix = m_LanguageService.GetString("label.total.actual.titlecase");
                }
                if (tableView.CombinedTotal != null)
                {
                    tableView.CombinedTotal.HeaderPrefix = m_LanguageService.GetString("label.combined.total.titlecase");
                }
                if (tableView.SimulatedTotal != null)
                {
                    tableView.SimulatedTotal.HeaderPrefix = m_LanguageService.GetString("label.total.simulated.titlecase");
                }
            }
        }

        /// <summary>
        /// Sets the precision used for greek formatting on each summary that exists; the table rows
        /// are not touched.
        /// </summary>
        public static void UpdatePositionsTableViewSymbolPrecision(PositionsTableView tableView, int decimalPlaces)
        {
            if (tableView != null)
            {
                if (tableView.ActualTotal != null)
                {
                    tableView.ActualTotal.SymbolDecimalPlaces = decimalPlaces;
                }
                if (tableView.CombinedTotal != null)
                {
                    tableView.CombinedTotal.SymbolDecimalPlaces = decimalPlaces;
                }
                if (tableView.SimulatedTotal != null)
                {
                    tableView.SimulatedTotal.SymbolDecimalPlaces = decimalPlaces;
                }
            }
        }

        /// <summary>
        /// Replaces any existing TableData with a new table holding numberOfRows fresh rows; zero
        /// or a negative count gives an empty table.
        /// </summary>
        static void CreateTableData(PositionsTableView tableView, int numberOfRows)
        {
            tableView.TableData = new PositionsTable();
            for (int i = 0; i < numberOfRows; ++i)
            {
                tableView.TableData.AddRow(new PositionsTableRow());
            }
        }

        /// <summary>
        /// The text keys here must match the ones in UpdatePositionsTableViewLocalization, or a
        /// language change will show a different header.
        /// </summary>
        static PositionsTableSummaryRowView CreateActualSummary()
        {
            return new PositionsTableSummaryRowView()
                            {
                                HeaderPrefix = m_LanguageService.GetString("label.total.actual.titlecase"),
                                HeaderColor = m_ColorActual,
                                RowData = new PositionsTableSummaryRow()
                            };
        }

        static PositionsTableSummaryRowView CreateCombinedSummary()
        {
            return new PositionsTableSummaryRowView()
                            {
                                HeaderPrefix = m_LanguageService.GetString("label.combined.total.titlecase"),
                                HeaderColor = m_ColorCombined,
                                RowData = new PositionsTableSummaryRow()
                            };
        }

        /// <summary>
        /// This is the only summary built with IsSimulatedTotal set to true.
        /// </summary>
        static PositionsTableSummaryRowView CreateSimulatedSummary()
        {
            return new PositionsTableSummaryRowView()
                            {
                                HeaderPrefix = m_LanguageService.GetString("label.total.simulated.titlecase"),
                                HeaderColor = m_ColorSimulated,
                                RowData = new PositionsTableSummaryRow(),
                                IsSimulatedTotal = true
                            };
        }
    }
}
