/*
 * Returns the first non-null value of a multi-binding, so later bindings act as fallbacks for
 * earlier ones, or null when every value is null; converting back throws NotSupportedException.
 */
using System;
using System.Linq;
using System.Windows.Data;
using System.Globalization;

namespace PTPresentation.Controls
{
  public class FallbackPropertyConverter : IMultiValueConverter
  {
    #region IMultiValueConverter Members

    public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
    {
      return values.FirstOrDefault(o => o != null);
    }

    public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
    {
      throw new NotSupportedException();
    }

    #endregion
  }
}
