using System;
using System.Globalization;
using System.Windows.Data;
using Models;

namespace PTPresentation.Util.Converters
{
    /// <summary>
    /// Turns a price direction into the vertical offset a price blinks from: up-ticks rise from below, down-ticks
    /// drop from above; the parameter is the distance (10 when not given).
    /// </summary>
    public class VerticalBlinkConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            double distance = parameter == null ? 10 : System.Convert.ToDouble(parameter, CultureInfo.InvariantCulture);
            return value is PriceDirection direction
                ? direction == PriceDirection.UP ? distance : direction == PriceDirection.DOWN ? -distance : 0.0
                : 0.0;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
