/*
 * Converts either way between Color and SolidColorBrush; both methods accept either type and
 * return the other, so the value's runtime type decides the result and targetType is never
 * consulted.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;

namespace PTPresentation.Util
{
    /// <summary>
    /// Converter to support color to brush and vice-versa.
    /// </summary>
    public class ColorToSolidColorBrushValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A null value passes through as null in both directions.
            if (value == null)
            {
                return null;
            }

            if (value is Color)
            {
                return new SolidColorBrush((Color)value);
            }

            if (value is SolidColorBrush)
            {
                return ((SolidColorBrush)value).Color;
            }

            // Any other type, for example a gradient brush or a string, throws
            // InvalidOperationException naming that type.
            throw new InvalidOperationException("Unsupported type [" + value.GetType().Name + "], ColorToSolidColorBrushValueConverter.Convert()");
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null)
            {
                return null;
            }

            // ConvertBack mirrors Convert, so a binding works whichever side holds the brush.
            if (value is SolidColorBrush)
            {
                return ((SolidColorBrush)value).Color;
            }

            if (value is Color)
            {
                return new SolidColorBrush((Color)value);
            }

            throw new InvalidOperationException("Unsupported type [" + value.GetType().Name + "], ColorToSolidColorBrushValueConverter.ConvertBack()");
        }
    }
}
