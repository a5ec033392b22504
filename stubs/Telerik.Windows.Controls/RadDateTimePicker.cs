// Stand-in for Telerik UI for WPF's RadDateTimePicker/RadDatePicker: a nullable SelectedDate whose change raises ParseDateTimeValue.
using System;
using System.Windows;
using System.Windows.Controls;

namespace Telerik.Windows.Controls
{
    public class RadDateTimePicker : Control
    {
        public delegate void ParseDateTimeEventHandler(object sender, RoutedEventArgs e);

        /// <summary>
        /// Raises ParseDateTimeValue on each SelectedDate change, unlike Telerik, which raises it
        /// when parsing typed text.
        /// </summary>
        public static readonly DependencyProperty SelectedDateProperty = DependencyProperty.Register(
            nameof(SelectedDate), typeof(DateTime?), typeof(RadDateTimePicker),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                (d, e) => ((RadDateTimePicker)d).ParseDateTimeValue?.Invoke(d, new RoutedEventArgs())));

        public DateTime? SelectedDate
        {
            get => (DateTime?)GetValue(SelectedDateProperty);
            set => SetValue(SelectedDateProperty, value);
        }

        public event ParseDateTimeEventHandler ParseDateTimeValue;
    }

    public class RadDatePicker : RadDateTimePicker { }
}
