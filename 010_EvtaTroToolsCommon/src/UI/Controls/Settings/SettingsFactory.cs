/*
 * Builds a Data.Settings snapshot from the injected prices settings service. Each value is read
 * through its own getter at the moment Create is called.
 */
using EvtaTro.Tools.Common.Services.FxPricesSettings;

namespace EvtaTro.Tools.Common.UI.Controls.Settings
{
    public class SettingsFactory
    {
        private readonly IPricesSettingsService m_Settings;

        public SettingsFactory(IPricesSettingsService settings)
        {
            m_Settings = settings;
        }

        /// <summary>
        /// Returns a new object on each call, so changing one result never affects another. Spread
        /// is not read from the service, so it keeps the new object's default of 0.
        /// </summary>
        public Data.Settings Create()
        {
            return new Data.Settings
                {
                    Crux = m_Settings.GetCrux(),
                    AtTheMoney = m_Settings.GetAtTheMoney(),
                    StrikeIncrement = m_Settings.GetStrikeIncrement(),
                    DomesticInterest = m_Settings.GetDomesticInterest(),
                    ForeignInterest = m_Settings.GetForeignInterest(),
                    SlopeLower = m_Settings.GetSlopeLower(),
                    CurveLower = m_Settings.GetCurveLower(),
                    SlopeUpper = m_Settings.GetSlopeUpper(),
                    CurveUpper = m_Settings.GetCurveUpper()
                };
        }
    }
}
