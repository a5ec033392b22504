/*
 * Makes an element visible only when the first two bound booleans are both true. Missing or
 * non-bool values count as true, so null or empty input gives Visible. Example: [true, false]
 * gives Collapsed, and [true, "x"] gives Visible. ConvertBack throws, so only one-way binding
 * works.
 */
#region Using

using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

#endregion

namespace PTPresentation.Util
{
    [ValueConversion(typeof(bool), typeof(Visibility))]
    public class MultiBoolToVisibilityConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            bool ItemTextValid = true;
            bool OneHasFocus = true;
            if (values != null && values.Length > 0)
            {
                if (values[0] is bool)
                    ItemTextValid = (bool)values[0];
                if (values.Length > 1)
                {
                    if (values[1] is bool)
                        OneHasFocus = (bool)values[1];
                }

            }
            return (ItemTextValid && OneHasFocus) ? Visibility.Visible : Visibility.Collapsed;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter,CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
