namespace PTPresentation.Views
{
    using System;
    using System.Windows;
    using System.Windows.Controls;

    using PTPresentation.Commands;
    using PTPresentation.ViewModels;
    using PTPresentation.Controls;
    using PTPresentation.Util;

    /// <summary>
    /// Interaction logic for OrderView.xaml
    /// </summary>
    public partial class OrderView : UserControl
    {
        /// <summary>
        /// Constructs a new instance.
        /// </summary>
        public OrderView()
        {
            this.InitializeComponent();
        }

        #region Utilities

        /// <summary>
        /// Executes a function, converting the model's type
        /// and deferring to a fallback value if the model is not of the same type.
        /// </summary>
        /// <typeparam name="R">The return type.</typeparam>
        /// <param name="f">The function to execute in response to the conversion.</param>
        /// <param name="fallback">The fallback return value, if the model cannot be converted to the given type.</param>
        R modelExec<R>(Func<OrderViewModel, R> f, R fallback)
        {
            var m = DataContext as OrderViewModel;
            // Returns the fallback when the DataContext is not an OrderViewModel, so handlers do
            // nothing before a model is attached.
            return m == null ? fallback : f(m);
        }

        #endregion

        #region Stop/limit expansion events

        /// <summary>
        /// Handles the stop/limit expanding the stop and limit indicators.
        /// </summary>
        void Expander_Expanded(object sender, RoutedEventArgs e)
        {
            // Expanding checks both boxes, and their Checked handlers create the stop and limit
            // legs.
            if (this.DataContext is OrderViewModel)
            {
                stopCheck.IsChecked = true;
                limitCheck.IsChecked = true;
            }
        }

        /// <summary>
        /// Handles the stop/limit collapsing the stop and limit indicators.
        /// </summary>
        void Expander_Collapsed(object sender, RoutedEventArgs e)
        {
            // Collapsing clears both boxes, and their Unchecked handlers remove both legs from the
            // model.
            stopCheck.IsChecked = false;
            limitCheck.IsChecked = false;
        }

        /// <summary>
        /// Toggles the stop's availability.
        /// </summary>

        void stopCheck_Checked(object sender, RoutedEventArgs e)
        {
            // A fresh stop leg is built from the model each time the box is checked.
            modelExec(m => m.ContingentStop = m.ToContingentStop(), (OrderViewModel)null);
        }

        /// <summary>
        /// Toggles the stop's availability.
        /// </summary>

        void stopCheck_Unchecked(object sender, RoutedEventArgs e)
        {
            // Clearing the box removes the stop leg entirely, so its values are not kept for
            // later.
            modelExec(m => m.ContingentStop = null, (OrderViewModel)null);
        }

        /// <summary>
        /// Toggles the limit's availability.
        /// </summary>

        void limitCheck_Checked(object sender, RoutedEventArgs e)
        {
            // A fresh limit leg is built from the model each time the box is checked.
            modelExec(m => m.ContingentLimit = m.ToContingentLimit(), (OrderViewModel)null);
        }

        /// <summary>
        /// Toggles the limit's availability.
        /// </summary>

        void limitCheck_Unchecked(object sender, RoutedEventArgs e)
        {
            // Clearing the box removes the limit leg entirely, so its values are not kept for
            // later.
            modelExec(m => m.ContingentLimit = null, (OrderViewModel)null);
        }

        #endregion

        /// <summary>
        /// Handles switching the model in the precision converter.
        /// </summary>

        void UserControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            var model = this.DataContext as OrderViewModel;
            if (model != null)
            {
                // FindResource throws if PriceConverter is missing. The converter is a shared
                // resource, so it is set to this instrument's total precision each time the model
                // changes.
                var converter = FindResource("PriceConverter") as PriceToStringConverter;
                if (converter != null)
                    converter.Precision = model.Instrument.TotalPrecision;
            }
        }
    }
}
