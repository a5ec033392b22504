/*
 * Narrows an instrument list in two stages for a picker form. The group stage cuts the full list
 * down to one InstrumentGroup, and the text stage keeps the entries whose name or description
 * contains the typed text, ignoring case. Setting Instruments or GroupFilter rebuilds the group
 * stage and then reruns the text stage. Setting FilterText reruns only the text stage.
 * FilteredInstruments holds the output that views bind to.
 */
using System.Collections.Generic;
using System.Linq;
using Models;

namespace PTPresentation.ViewModels
{
    public class FinderViewModel : ViewModel, FormViewModel {
        /// <summary>
        /// Result of the group stage, kept so that typing in FilterText does not rerun
        /// FilterByGroup.
        /// </summary>
        private List<Instrument> groupFilteredInstruments;
        private string filterText = string.Empty;

        public FinderViewModel() {
            // Runs the GroupFilter setter, so the group stage is first computed against whatever
            // Instruments holds before any list has been assigned.
            GroupFilter = InstrumentGroup.Fx;
        }

        public IList<Instrument> Instruments {
            private get { return (IList<Instrument>)GetValue("Instruments"); }

            set
            {
                SetValue("Instruments", value);
                groupFilteredInstruments = InstrumentHelper.FilterByGroup(value, GroupFilter);
                ApplyFilter();
            }
        }

        private void ApplyFilter() {
            // With no text, the output is the group list object itself, not a copy of it.
            if (string.IsNullOrEmpty(filterText)) {
                FilteredInstruments = groupFilteredInstruments;
                return;
            }
            // filterText is already trimmed and upper-cased, so upper-casing each name and
            // description gives a case-insensitive substring match. For example, typing " eur "
            // stores "EUR", which matches a name such as "EURUSD".
            FilteredInstruments = groupFilteredInstruments.Where(e =>
                e.Name.ToUpperInvariant().Contains(filterText) || e.Description.ToUpperInvariant().Contains(filterText)
                ).ToList();
        }

        public string FilterText {
            get { return filterText; }
            set {
                // Null or empty becomes empty, and whitespace-only input trims to empty and so
                // clears the filter. Any other text is trimmed and upper-cased once here, so
                // ApplyFilter need not do it for each item.
                filterText = string.IsNullOrEmpty(value) ? string.Empty : value.Trim().ToUpperInvariant();
                ApplyFilter();
            }
        }

        public IList<Instrument> FilteredInstruments {
            get { return (IList<Instrument>)GetValue("FilteredInstruments"); }
            private set { SetValue("FilteredInstruments", value); }
        }

        public bool IsNotCashTrader
        {
            get { return (bool)GetValue("IsNotCashTrader"); }
            set
            {
                SetValue("IsNotCashTrader", value);
            }
        }

        public InstrumentGroup GroupFilter {
            get { return (InstrumentGroup)GetValue("GroupFilter"); }
            set {
                SetValue("GroupFilter", value);
                groupFilteredInstruments = InstrumentHelper.FilterByGroup(Instruments, value);
                ApplyFilter();
            }
        }
    }
}
