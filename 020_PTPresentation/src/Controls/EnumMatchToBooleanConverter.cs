using System; 
using System.Windows.Data;
using System.Globalization;

namespace PTPresentation.Controls
{
  /// <summary>
  /// Converter that indicates whether two values match
  /// </summary> 
  public class EnumMatchToBooleanConverter : IValueConverter
  {
    #region IValueConverter Members

    /// <summary>
    /// Convert method for this <see cref="IValueConverter"/>
    /// </summary>
    public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
    {
      // A missing value or parameter never matches, so a radio button bound to an unset property
      // shows unchecked.
      if (value == null || parameter == null)
      {
        return false;
      }
      string checkValue = value.ToString();
      string targetValue = parameter.ToString();
      // Comparison is by name and ignores case, so the parameter "cash" also matches the value
      // Cash.
      return checkValue.Equals(targetValue, StringComparison.InvariantCultureIgnoreCase);
    }

    /// <summary>
    /// ConvertBack method for this <see cref="IValueConverter"/>
    /// </summary>
    public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
    {
      if (value == null || parameter == null)
      { 
        return null;
      }
      bool useValue = (bool)value;
      string targetValue = parameter.ToString();
      if (useValue)
      {
        // Only the checked button writes back; Enum.Parse throws if the parameter names no member
        // of the target type.
        return Enum.Parse(targetType, targetValue);
      }

      // Returning null for an unchecked button is what the binding receives when a sibling button
      // becomes unchecked.
      return null;
    }

    #endregion
  }
}
