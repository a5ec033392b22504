/*
 * Supplies DevExpress editor strings, taking the date editor's Today and Clear button captions
 * from the language service by key and leaving every other string id to the base localizer.
 */
using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common.Services.Language;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class EditorsLocalizer
        : Localizer
    {
        private readonly ILanguageService m_LanguageService;

        public EditorsLocalizer(ILanguageService languageService)
        {
            // The service must be non-null for the two captions to resolve.
            m_LanguageService = languageService;
        }

        public override string GetLocalizedString(StringId id)
        {
            switch (id)
            {
                case StringId.DateEditToday:
                    return m_LanguageService.GetString("tools.dateedit.btn.today");
                case StringId.DateEditClear:
                    return m_LanguageService.GetString("tools.dateedit.btn.clear");
                default:
                    return base.GetLocalizedString(id);
            }
        }
    }
}
