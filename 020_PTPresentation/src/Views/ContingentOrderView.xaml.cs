/*
 * When the view's data context becomes an order view model, sets the Precision of the
 * PriceConverter resource to that order's instrument total precision; any other data context
 * leaves the converter as it was.
 */
using PTPresentation.Controls;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace PTPresentation.Views
{
    public partial class ContingentOrderView : UserControl
    {
        public ContingentOrderView()
        {
            InitializeComponent();
        }

        private void UserControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            var orderViewModel = DataContext as ViewModels.OrderViewModel;
            if (orderViewModel != null)
            {
                // FindResource throws if no resource has this key, so the null check below only
                // covers a resource of another type.
                var converter = this.FindResource("PriceConverter") as PriceToStringConverter;
                if (converter != null)
                {
                    converter.Precision = orderViewModel.Instrument.TotalPrecision;
                }
            }
        }
    }
}
