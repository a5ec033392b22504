/*
 * Provides localized strings and culture-aware date formatting, and can push its culture onto the
 * current thread. The culture comes from a name passed in, from the en-US default, or from the
 * language element of an XML configuration file. If that file can't be loaded or has no such
 * element, en-US is used instead. Changing the culture rebuilds the string table, applies the
 * culture to the thread and then raises CultureChanged.
 */
using EvtaTro.Tools.Common.Services.Common;
using EvtaTro.Tools.Common.Services.Logging;
using CybeBex.Strings;
using System;
using System.Globalization;
using System.Threading;
using System.Xml;
using System.Xml.XPath;

namespace EvtaTro.Tools.Common.Services.Language
{
    public class LanguageService : ILanguageService
    {
        public const string DEFAULT_CULTURE = "en-US";

        private PTStrings m_PTStrings;
        private CultureInfo m_Culture;

        /// <summary>
        /// Unlike the string constructor, this takes a ready string table and builds the culture
        /// with new CultureInfo directly, so no development-language check applies.
        /// </summary>
        public LanguageService(PTStrings ptStrings, string culture)
        {
            m_PTStrings = ptStrings;
            m_Culture = new CultureInfo(culture);
        }

        public LanguageService()
            : this(DEFAULT_CULTURE)
        {
        }

        public LanguageService(IFilePathProvider filePathProvider)
            : this(GetCultureFromFile(filePathProvider.FilePath))
        {
        }

        public LanguageService(string culture)
        {
            // Builds the string table and the culture from the same name, which keeps the two in
            // step.
            SetCulture(culture);
        }

        public CultureInfo CurrentCulture
        {
            get { return m_Culture; }
        }

        // Events
        public event EventHandler CultureChanged;
        // Methods
        public string GetString(string key)
        {
            return m_PTStrings.GetValue(key);
        }

        public string GetStringWithDefault(string key, string defaultValue)
        {
            return m_PTStrings.GetValueWithDefault(key, defaultValue);
        }

        public string GetMonthName(int month)
        {
            return m_Culture.DateTimeFormat.GetMonthName(month);
        }

        public string GetShortMonthName(int month)
        {
            // Year 1900 and day 1 only serve to make a valid date for the month; a month outside 1
            // to 12 makes the DateTime constructor throw.
            DateTime dt = new DateTime(1900, month, 1);
            return dt.ToString("MMM", m_Culture);
        }

        public string FormatDate(DateTime date, string format)
        {
            return date.ToString(format, m_Culture);
        }
        
        public DateTime ParseDateTime(string dateTime)
        {
            return DateTime.Parse(dateTime, m_Culture);
        }

        public void ApplyCulture()
        {
            Thread.CurrentThread.CurrentCulture = m_Culture;
            Thread.CurrentThread.CurrentUICulture = m_Culture;
        }

        public void ChangeCulture(string culture)
        {
            SetCulture(culture);
            ApplyCulture();
            // Raised after the thread culture is set, so handlers that reformat text on this
            // thread already see the new culture.
            if (CultureChanged != null)
                CultureChanged(this, new EventArgs());
        }

        public static void ApplyCultureFromConfig()
        {
            LanguageService lang = new LanguageService(FilePathProviderFactory.GetConfigurationFilePathProvider());
            lang.ApplyCulture();
        }

        private void SetCulture(string culture)
        {
            m_PTStrings = new PTStrings(culture);
            // For the development language, the culture name is replaced by an empty string, which
            // CreateSpecificCulture turns into the invariant culture.
            m_Culture = CultureInfo.CreateSpecificCulture(m_PTStrings.IsDevLang ? "" : culture);
        }

        private static string GetCultureFromFile(string filePath)
        {
            XmlDocument doc = new XmlDocument();
            // With no resolver set, loading does not fetch external DTDs or entities.
            doc.XmlResolver = null;
            try
            {
                doc.Load(filePath);
            }
            catch(Exception ex)
            {
                LoggingService.Instance.Log(ex);
                return DEFAULT_CULTURE;
            }

            XPathNavigator navigator = doc.CreateNavigator();
            if (!MoveToLanguageSection(navigator))
            {
                LoggingService.Instance.Log("Could not find 'language' element in configuration file.");
                return DEFAULT_CULTURE;
            }

            // The inner XML of the language element is taken as the culture name; for example,
            // <language>de-DE</language> yields de-DE.
            return navigator.InnerXml;
        }

        private static bool MoveToLanguageSection(XPathNavigator navigator)
        {
            //PTConfiguration element is the configuration root
            navigator.MoveToChild("PTConfiguration", "");
            // The first move's result is ignored. If the root element is not PTConfiguration, the
            // navigator stays at the document root, and language is looked for as the root element
            // instead.
            return navigator.MoveToChild("language", "");
        }
    }
}
