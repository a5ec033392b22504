/*
 * Provides the special tenor entries: a localized "all tenors" item for each repository and a
 * static Null item with an empty name. Both use DateTime.MinValue as their date.
 */
using BridgeTraderInterfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.RiskManager.Model.Calculations.Data;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;

namespace EvtaTro.Tools.RiskManager.View.Data
{
    public class TenorRepository
    {
        readonly TenorData m_All;
        
        public TenorRepository(ILanguageService languageService)
        {
            m_All = new TenorData(languageService.GetString("label.all.tenors.uppercase.titlecase"),System.DateTime.MinValue);
        }

        public TenorData All { get { return m_All; } }
        /// <summary>
        /// One instance shared by every repository; unlike All, it is never localized.
        /// </summary>
        public static TenorData Null = new TenorData("",System.DateTime.MinValue);

    }
}
