/*
 * Lets a single-value converter work inside a multi-binding. Convert forwards only the first bound
 * value, or null when none arrive, to MyDelegate. ConvertBack wraps the delegate's result in a
 * one-element array and passes it the first target type.
 */
using System;
using System.Text;
using System.Windows.Data;

namespace PTPresentation.Views
{
    public class MultiToSingleValueConverter : IMultiValueConverter
    {
        public IValueConverter MyDelegate { get; set; }

        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // With no delegate set, Convert returns null and ConvertBack returns an empty array.
            IValueConverter converter = this.MyDelegate;            
            object value = (values == null || values.Length == 0) ? null : values[0];
            return converter == null ? null : converter.Convert(value, targetType, parameter, culture);
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
            IValueConverter converter = this.MyDelegate;
            Type type = (targetTypes == null || targetTypes.Length == 0) ? null : targetTypes[0];
            return (converter == null) ? new object[0] : new object[] { converter.ConvertBack(value, type, parameter, culture) };
        }
    }
}
