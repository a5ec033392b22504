/*
 * Backs one row of the option map: a list of cell view models plus the header, symbol, tenor and
 * strategy texts that label the row. The constructor gives every row an empty cell list and an
 * empty header, so the view can bind to them before any cells are added.
 */
using System.Collections.ObjectModel;

namespace PTPresentation.ViewModels
{
    public class OptionMapRowViewModel : ViewModel
    {
        /// <summary>
        /// Cells in display order for this row. The collection is observable, so added or removed
        /// cells reach the view without replacing the collection.
        /// </summary>
        public ObservableCollection<OptionMapCellViewModel> OptionValues
        {
            get { return (ObservableCollection<OptionMapCellViewModel>)GetValue(nameof(OptionValues)); }
            set { SetValue(nameof(OptionValues), value); }
        }

        public string RowHeader
        {
            get { return (string)GetValue(nameof(RowHeader)); }
            set { SetValue(nameof(RowHeader), value); }
        }

        public string RowHeader2
        {
            get { return (string)GetValue(nameof(RowHeader2)); }
            set { SetValue(nameof(RowHeader2), value); }
        }

        public string Symbol
        {
            get { return (string) GetValue(nameof(Symbol)); }
            set { SetValue(nameof(Symbol), value);}
        }

        public string Tenor
        {
            get { return (string) GetValue(nameof(Tenor)); }
            set { SetValue(nameof(Tenor), value);}
        }

        public string Strategy
        {
            get { return (string)GetValue(nameof(Strategy)); }
            set { SetValue(nameof(Strategy), value); }
        }

        /// <summary>
        /// The collection is created here, so OptionValues is non-null unless a caller replaces it.
        /// </summary>
        public OptionMapRowViewModel()
        {
            OptionValues = new ObservableCollection<OptionMapCellViewModel>();
            RowHeader = "";
        }
    }
}
