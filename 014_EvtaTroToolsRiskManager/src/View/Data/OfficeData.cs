/*
 * Lookup items for offices, whose value is the office number; demo offices get a localized suffix
 * on their display text. OfficeRepository creates two special entries with negative values, -1 for
 * all offices and -99 for a blank choice, and IsRealOffice reports both as not real.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class OfficeData : LookUpEditItem<long>
    {
        public readonly bool IsDemo;

        /// <summary>
        /// The display text is the office number itself.
        /// </summary>
        public OfficeData(ILanguageService languageService, long officeNumber,bool isDemo)
            : this(languageService, officeNumber, officeNumber.ToString(), isDemo)
        {
        }

        public OfficeData(ILanguageService languageService, long value, string displayText, bool isDemo)
            : base(value, displayText)
        {
            IsDemo = isDemo;
            // Without a language service, a demo office keeps IsDemo set but is shown without the
            // suffix.
            if (isDemo && languageService != null)
            {
                m_DisplayText += " " + languageService.GetString("lbl.demo.account.suffix");
            }
        }

        public bool IsRealOffice
        {
            // Zero also counts as not real, as do the -1 and -99 entries.
            get { return Value > 0; }
        }
    }

    public class OfficeRepository
    {
        public readonly OfficeData All;
        public readonly OfficeData Blank;
        
        public OfficeRepository(ILanguageService languageService)
        {
            All = new OfficeData(languageService, -1, languageService.GetString("lbl.all"),false);
            Blank = new OfficeData(languageService, -99, languageService.GetString("title.office.with.dots"), false);
        }
    }
}
