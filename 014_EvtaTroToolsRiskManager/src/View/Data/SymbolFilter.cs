/*
 * Exposes a selected SymbolData through ISymbolFilter: its short symbol and caption, whether it is
 * the special "all" or "summary" entry, and whether the filter serves a summary calculation.
 */
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class SymbolFilter : ISymbolFilter
    {
        readonly SymbolData m_Symbol;
        readonly SymbolRepository m_SymbolRepository;
        readonly bool m_IsForSummaryCalculation;

        public SymbolFilter(SymbolData symbol, SymbolRepository symbolRepository, bool isForSummaryCalculation)
        {
            m_Symbol = symbol;
            m_SymbolRepository = symbolRepository;
            m_IsForSummaryCalculation = isForSummaryCalculation;
        }

        public bool IsForSummaryCalculation
        {
            get { return m_IsForSummaryCalculation; } 
        }

        public string ShortSymbol
        {
            get { return m_Symbol.Symbol; }
        }

        public string LongSymbol
        {
            get { return m_Symbol.Caption; }
        }

        /// <summary>
        /// The filter must be built with the same SymbolRepository that supplied the selection, or
        /// these checks never match.
        /// </summary>
        public bool IsAllSymbol
        {
            get { return m_Symbol == m_SymbolRepository.All; } //reference comparison
        }

        public bool IsSummarySymbol
        {
            get { return m_Symbol == m_SymbolRepository.Summary; } //reference comparison
        }
    }
}
