using System;
using System.Windows.Data;
using System.Windows;

namespace PTPresentation.Controls
{
    /// <summary>
    /// Converts a string to a visibility value that gets hidden if the string is empty or null.
    /// </summary>
    [ValueConversion(typeof(string), typeof(Visibility))]
    public class NullorEmptyStringToVisibilityHiddenConverter : IValueConverter
    {
        /// <summary>
        /// A null or empty string hides the element.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value != null)
            {
                // The cast throws for any non-string value, so this converter is only for string
                // bindings.
                return string.IsNullOrEmpty((string)value) ? Visibility.Hidden : Visibility.Visible;
            }
            else
            {
                return Visibility.Hidden;
            }
        }

        /// <summary>
        /// The converter is one-way; binding it two-way throws when the target changes.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
