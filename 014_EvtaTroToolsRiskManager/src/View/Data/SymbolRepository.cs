/*
 * Holds three special SymbolData entries, summary, all and a null entry, each created once so it
 * can be matched by reference, as SymbolFilter does. On a language change,
 * UpdateSymbolRepositoryLocalization rewrites the display text of the summary and all entries in
 * place rather than creating new objects. This keeps existing references to those entries valid.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class SymbolRepository
    {
        readonly SymbolData m_Summary;
        readonly SymbolData m_Null;
        readonly SymbolData m_All;

        public SymbolRepository(ILanguageService languageService)
        {
            m_Summary = new SymbolData(languageService.GetString("label.summary.titlecase"));
            m_All = new SymbolData(languageService.GetString("label.all.uppercase"));
            // The Null entry is built from fixed values and is not relocalized later.
            m_Null = new SymbolData(string.Empty, -1);
        }

        public SymbolData Summary
        {
            get { return m_Summary; }
        }

        public SymbolData All
        {
            get { return m_All; }
        }

        public SymbolData Null
        {
            get { return m_Null; }
        }

        public void UpdateSymbolRepositoryLocalization(ILanguageService languageService)
        {
            // A null service leaves both texts as they were.
            if (languageService != null)
            {
                ((LookUpEditItem<int>)m_Summary).DisplayText = languageService.GetString("label.summary.titlecase");
                ((LookUpEditItem<int>)m_All).DisplayText = languageService.GetString("label.all.uppercase");
            }
        }
    }

}
