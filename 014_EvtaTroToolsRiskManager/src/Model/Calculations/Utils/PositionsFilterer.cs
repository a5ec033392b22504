/*
 * Rebuilds the positions container's filtered actual and simulated lists from its full lists. It
 * uses a symbol filter together with the header's tenor, instrument, customer and office
 * selections and the pending checkbox, all read from the info provider. FilterAll runs the actual
 * pass, then the simulated pass, then raises PositionsFiltered. The event carries the filter's
 * summary flag and is skipped while updates are suspended. Each pass reads the full list, clears
 * the filtered list and re-adds the matching positions in the full list's order.
 */
using System;
using System.Linq;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.Model.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Utils
{
    /// <summary>
    /// Fills the filtered actual and simulated lists of the positions container from the full lists,
    /// by symbol, instrument and tenor, and for actual positions by customer and pending.
    /// Blank simulated rows always stay, so new what-if rows can be entered.
    /// </summary>
    public class PositionsFilterer : IPositionsFilterer
    {
        private readonly IRiskManagerInfoProvider m_Info;
        /// <summary>
        /// Gates only the PositionsFiltered event; filtering still runs while suspended, and
        /// ResumeUpdates does not raise a missed event.
        /// </summary>
        private bool m_UpdatesSuspended;

        public event EventHandler<PositionsFilteredEventArgs> PositionsFiltered;

        public PositionsFilterer(IRiskManagerInfoProvider info)
        {
            m_Info = info;
        }

        public void SuspendUpdates()
        {
            m_UpdatesSuspended = true;
            m_Info.Positions.SuspendUpdates();
        }

        public void ResumeUpdates()
        {
            m_UpdatesSuspended = false;
            m_Info.Positions.ResumeUpdates();
        }

        public void FilterAll()
        {
            FilterAll(m_Info.CreateSymbolFilterFor(m_Info.SelectedHeaderSymbol, false));
        }

        public void FilterAll(ISymbolFilter filter)
        {
            FilterActual(filter);
            FilterSimulated(filter);
            // Raised only after both lists are rebuilt, so handlers never see actual and simulated
            // lists filtered by different filters.
            if (!m_UpdatesSuspended && PositionsFiltered != null)
            {
                PositionsFiltered(this, new PositionsFilteredEventArgs(filter.IsForSummaryCalculation));
            }
        }

        public void FilterActual(ISymbolFilter filter)
        {
            var all = m_Info.Positions.AllActual;
            m_Info.Positions.ClearActual();
            foreach (var position in all.Where(p => IsVisible(p, filter) && IsVisibleActual(p)))
            {
                m_Info.Positions.AddActual(position);
            }
        }

        public void FilterSimulated(ISymbolFilter filter)
        {
            var all = m_Info.Positions.AllSimulated;
            m_Info.Positions.ClearSimulated();
            // Rows with a null or empty symbol bypass every check, including tenor and instrument.
            foreach (var position in all.Where(p => string.IsNullOrEmpty(p.Symbol) || IsVisible(p, filter)))
            {
                m_Info.Positions.AddSimulated(position);
            }
        }

        private bool IsVisible(Position position, ISymbolFilter filter)
        {
            // An All or summary filter passes every symbol; otherwise the symbol must equal
            // ShortSymbol exactly, case included.
            if (!filter.IsAllSymbol && !filter.IsSummarySymbol && position.Symbol != filter.ShortSymbol)
            {
                return false;
            }
            var tenor = m_Info.SelectedHeaderTenor;
            // Only options are held to the tenor, and only the date part of the expiry is
            // compared, so the time of day never hides a row.
            if (tenor != null && tenor.IsRealTenor && position.IsOption() && position.Expiry.Date != tenor.Value.Date)
            {
                return false;
            }
            // No selected instrument counts as AllTrades, and forwards count as cash in every
            // cash-based choice.
            switch (m_Info.SelectedHeaderInstrument == null ? Instrument.AllTrades : m_Info.SelectedHeaderInstrument.Value)
            {
                case Instrument.Cash: return position.IsCash() || position.IsForward();
                case Instrument.Options: return position.IsOption();
                case Instrument.Calls: return position.IsCall();
                case Instrument.Puts: return position.IsPut();
                case Instrument.CashPlusCalls: return position.IsCash() || position.IsForward() || position.IsCall();
                case Instrument.CashPlusPuts: return position.IsCash() || position.IsForward() || position.IsPut();
                default: return true;
            }
        }

        /// <summary>
        /// A real customer shows only its own positions; "All" shows the customers visible under a
        /// real office, or everyone's.
        /// </summary>
        private bool IsVisibleActual(Position position)
        {
            // Pending rows are hidden before any customer or office check while the checkbox is
            // clear.
            if (position.Pending && !m_Info.CheckBoxPendingChecked)
            {
                return false;
            }
            var customer = m_Info.SelectedHeaderCustomer;
            if (customer != null && customer.IsRealCustomer)
            {
                return position.CustomerNumber == customer.Value;
            }
            var office = m_Info.SelectedHeaderOffice;
            // With no visible-customer data, the office choice is ignored and everyone shows.
            // Otherwise any entry keyed by the office may list the customer: with office 5 mapped
            // to customers 10 and 11, a row for customer 12 is hidden.
            if (office != null && office.IsRealOffice && m_Info.VisibleCustomers != null)
            {
                return m_Info.VisibleCustomers.Where(c => c.Key == office.Value).Any(c => c.Value.Contains(position.CustomerNumber));
            }
            return true;
        }
    }
}
