using System;
using System.Globalization;
using System.Windows.Data;

namespace PTPresentation.Controls
{
    /// <summary>Shows a price with the instrument's number of decimals and reads typed text back as a price.</summary>
    public class PriceToStringConverter : IValueConverter
    {
        public uint Precision { get; set; }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value == null ? string.Empty : System.Convert.ToDecimal(value, culture).ToString("F" + Precision, culture);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return decimal.TryParse(value as string, NumberStyles.Number, culture, out var price) ? price : (object)null;
        }
    }
}
