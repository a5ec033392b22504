/*
 * Holds a settable, change-notifying collection of orders; the empty constructor leaves Orders
 * null until a caller assigns it.
 */
using System.Collections.ObjectModel;

using Models;
using Telerik.Windows.Data;

namespace PTPresentation.ViewModels
{
    public class BlotterViewModel : ViewModel, FormViewModel
    {
        public ObservableCollection<IPTOrder> Orders { get; set; }

        public BlotterViewModel()
        {
            
        }
    }
}
