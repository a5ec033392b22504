/*
 * Switches the current thread's culture for the span of a using block: the constructor saves the
 * old culture and sets the new one, and Dispose restores the saved culture on whichever thread
 * calls it, so it must run on the constructing thread.
 */
using System.Globalization;
using System.Threading;
using System;

namespace EvtaTro.Tools.Common.Utils
{
    public class LocalizedAccessHelper : IDisposable
    {
        #region Fields

        private readonly CultureInfo m_CurrentCulture;

        #endregion

        #region Constructors

        public LocalizedAccessHelper(CultureInfo culture)
        {
            m_CurrentCulture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = culture;
        }

        public LocalizedAccessHelper(string culture)
            : this(CultureInfo.CreateSpecificCulture(culture))
        {

        }

        #endregion

        #region IDisposable

        public void Dispose()
        {
            Thread.CurrentThread.CurrentCulture = m_CurrentCulture;
        }

        #endregion
    }
}
