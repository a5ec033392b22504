/*
 * Changes the letter case of text through composite format strings. Convert passes the binding
 * parameter to string.Format with this object as provider. GetFormat hands back this object as the
 * ICustomFormatter, so Format receives each placeholder's format code and picks a casing strategy.
 * CAP, TITLE, UP and LOW are ready-made parameters for the four codes.
 */
using System;
using System.Globalization;
using System.Text;
using System.Windows.Data;
using Models;

namespace PTPresentation.Util
{
    [ValueConversion(typeof(string), typeof(string))]
    public class StringFormatter : IFormatProvider, ICustomFormatter, IValueConverter
    {
        #region Formatter

        /// <summary>
        /// ToIdentity, the default, returns the text unchanged; it covers null text, empty text and
        /// unknown format codes.
        /// </summary>
        public enum Strategy
        {
            ToIdentity,
            ToCapital,
            ToTitle,
            ToUpper,
            ToLower
        }

        /// <summary>
        /// Because string.Format asks the custom formatter first, "C" here capitalises the text
        /// instead of formatting it as currency.
        /// </summary>
        public const string cap = "C";
        public static readonly string CAP = "{0:"+cap+"}";
        public const string title = "C+";
        public static readonly string TITLE = "{0:" + title + "}";
        public const string up = "C*";
        public static readonly string UP = "{0:" + up + "}";
        public const string low = "L*";
        public static readonly string LOW = "{0:" + low + "}";

        public static readonly StringFormatter Instance = new StringFormatter();

        #region IFormatProvider Members

        public object GetFormat(Type formatType)
        {
            return (formatType == typeof(ICustomFormatter)) ? this : null;
        }

        #endregion

        #region ICustomFormatter Members

        public string Format(string format, object arg, IFormatProvider formatProvider)
        {
            string value = (arg == null) ? null : arg.ToString();

            var strategy = Strategy.ToIdentity;
            if (!string.IsNullOrEmpty(value))
            {
                if (!string.IsNullOrEmpty(format))
                {
                    // Codes are matched after upper-casing, so "c+" and "l*" work like "C+" and
                    // "L*".
                    switch (format.ToUpper())
                    {
                        case cap:
                            strategy = Strategy.ToCapital;
                            break;
                        case title:
                            strategy = Strategy.ToTitle;
                            break;
                        case up:
                            strategy = Strategy.ToUpper;
                            break;
                        case low:
                            strategy = Strategy.ToLower;
                            break;
                    }
                }
                switch (strategy)
                {
                    case Strategy.ToLower:
                        return value.ToLower();
                    case Strategy.ToUpper:
                        return value.ToUpper();
                    // Capital and title modes lower-case everything first, so "hELLO wORLD"
                    // becomes "Hello world" with "C" and "Hello World" with "C+".
                    case Strategy.ToCapital:
                        return ToCapital(value.ToLower());
                    case Strategy.ToTitle:
                        return ToTitle(value.ToLower());
                }
            }
            return value;
        }

        #endregion

        #endregion


        #region IValueConverter Members

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null) return value;
            // Null and empty input return without formatting; an empty or non-string parameter
            // returns the value itself, which need not be a string.
            if(value is string && ((string)value).Length <= 0) return string.Empty;

            string f = parameter as string;
            // With "{0:C*}" the value "abc" becomes "ABC"; text outside the placeholder is kept,
            // so "Name: {0:C}" yields "Name: " followed by the capitalised value.
            return string.IsNullOrEmpty(f) ? value : string.Format(this, f, value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Upper-cases the first character only when it is a lower-case letter and leaves the rest
        /// as given; Format reaches this only with non-empty text.
        /// </summary>
        string ToCapital(string s)
        {
            char c = s[0];
            if (Char.IsLetter(c) && !Char.IsUpper(c))
            {
                StringBuilder sb = new StringBuilder(s);
                return sb.Remove(0, 1).Insert(0, Char.ToUpper(c)).ToString();
            }
            return s;
        }

        /// <summary>
        /// Capitalises the first character and every letter that directly follows a whitespace
        /// character, editing a copy so that each check reads the unchanged input.
        /// </summary>
        string ToTitle(string s)
        {
            StringBuilder sb = new StringBuilder(s);
            int l = s.Length - 1;
            for (int i = 0; i < l; i++)
            {
                char c = s[i];
                if (i == 0 && Char.IsLetter(c) && !Char.IsUpper(c))
                {
                    sb.Remove(i, 1).Insert(i, Char.ToUpper(c));
                }
                else
                {
                    char n = s[i + 1];
                    if (Char.IsWhiteSpace(c) && Char.IsLetter(n) && !Char.IsUpper(n))
                        sb.Remove(i + 1, 1).Insert(i + 1, Char.ToUpper(n));
                }
            }
            return sb.ToString();
        }

        private string HandleOtherFormats(string format, object arg)
        {
            if (arg is IFormattable)
                return ((IFormattable)arg).ToString(format, CultureInfo.CurrentCulture);
            else if (arg != null)
                return arg.ToString();
            return string.Empty;
        }

        #endregion
    }
}
