using System;
using System.Globalization;

namespace EvtaTro.Tools.Common.Services.Language
{
    public class MockLanguageService : ILanguageService
    {
        #region ILanguageService Members

        public event EventHandler CultureChanged;

        public string GetString(string key)
        {
            return key;
        }

        public string GetStringWithDefault(string key, string defaultValue)
        {
            // The default value is ignored; the key is returned, just as in GetString.
            return key;
        }

        public string GetMonthName(int month)
        {
            return month.ToString();
        }

        public string GetShortMonthName(int month)
        {
            return month.ToString();
        }

        public string FormatDate(DateTime date, string format)
        {
            return date.ToString(format);
        }

        public DateTime ParseDateTime(string time)
        {
            return DateTime.Parse(time);
        }

        public void ApplyCulture()
        {
        }

        public void ChangeCulture(string culture)
        {
            // Raises CultureChanged without changing anything; the culture argument is not used.
            if (CultureChanged != null)
                CultureChanged(this, new EventArgs());
        }

        public CultureInfo CurrentCulture
        {
            get { return null; }
        }

        #endregion
    }
}
