/*
 * Translates display text through Strings.Instance and keeps the source's leading capital, falling
 * back to the source text when no translation comes back; Globalize runs the same conversion on
 * the shared Instance.
 */
using Models;
using System;
using System.Globalization;
using System.Text;
using System.Threading;
using System.Windows.Data;

namespace PTPresentation.Util
{
    [ValueConversion(typeof(string), typeof(string))]
    public class GlobalizationConverter:IValueConverter
    {
        public static readonly GlobalizationConverter Instance = new GlobalizationConverter();

        public static string Globalize(string source)
        {
            return (string) Instance.Convert(source, typeof(string), null, CultureInfo.CurrentCulture);
        }

        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null) return null;
            string source = value.ToString();
            // The key is the lower-cased text with spaces turned into underscores, so "Buy Order"
            // becomes "buy_order"; the lookup uses the thread's current culture, not the culture
            // argument.
            string key = source.ToString().ToLower().Replace(' ', '_');
            string target = Strings.Instance.GetString(key, Thread.CurrentThread.CurrentCulture);
            if (target != null && target.Length > 0)
            {
                // A capitalised source capitalises the translation's first character, so a
                // translation "ordre" for "Buy Order" becomes "Ordre".
                if(Char.IsUpper(source[0]))
                {
                    char upper = Char.ToUpper(target[0]);
                    target = new StringBuilder(target).Remove(0, 1).Insert(0, upper).ToString();
                }
                return target;
            }
            return source;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion
    }
}
