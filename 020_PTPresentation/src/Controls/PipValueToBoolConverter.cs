/*
 * One-way converter that returns true only when the value is strictly greater than zero; zero,
 * negative values and NaN give false. The value must be a boxed double, and ConvertBack throws, so
 * bindings that use it must be one-way.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using PTPresentation.Util;

namespace PTPresentation.Controls
{
    [ValueConversion(typeof(double), typeof(bool))]
    public class PipValueToBoolConverter: IValueConverter
    {
        public PipValueToBoolConverter()
        {
        }
        public object Convert(Object value, Type targetType, Object parameter, CultureInfo culture)
        {
            if((double)value > 0)
            {
                return true;
            }
            return false;
        }
        public object ConvertBack(Object value, Type targetType, Object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
