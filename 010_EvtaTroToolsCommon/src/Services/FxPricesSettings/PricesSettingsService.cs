/*
 * Adapts a prices settings object to IPricesSettingsService. Each getter reads one setting by its
 * SettingValueTypes key at call time, and the expiration date comes from the object's
 * ExpirationDate property. GetDaysToExpire is the only member that computes anything.
 */
using FxBPricesInterfaces;
using System;

namespace EvtaTro.Tools.Common.Services.FxPricesSettings
{
    internal class PricesSettingsService : IPricesSettingsService
    {
        private readonly IPricesSettings m_Settings;

        public PricesSettingsService(IPricesSettings settings)
        {
            m_Settings = settings;
        }

        public DateTime GetExpirationDate()
        {
            return m_Settings.ExpirationDate;
        }

        public double GetDomesticInterest()
        {
            return m_Settings.get_SettingsData(SettingValueTypes.DOM_INTEREST);
        }

        public double GetForeignInterest()
        {
            return m_Settings.get_SettingsData(SettingValueTypes.FOR_INTEREST);
        }

        public double GetCrux()
        {
            return m_Settings.get_SettingsData(SettingValueTypes.CRUX);
        }

        public double GetAtTheMoney()
        {
            return m_Settings.get_SettingsData(SettingValueTypes.AT_THE_MONEY);
        }

        public double GetSlopeLower()
        {
            return m_Settings.get_SettingsData(SettingValueTypes.SLOPE_LOWER);
        }

        public double GetSlopeUpper()
        {
            return m_Settings.get_SettingsData(SettingValueTypes.SLOPE_UPPER);
        }

        public double GetCurveLower()
        {
            return m_Settings.get_SettingsData(SettingValueTypes.CURVE_LOWER);
        }

        public double GetCurveUpper()
        {
            return m_Settings.get_SettingsData(SettingValueTypes.CURVE_UPPER);
        }

        public double GetStrikeIncrement()
        {
            return m_Settings.get_SettingsData(SettingValueTypes.STRIKE_INCREMENT);
        }

        public double GetMinimumSpread()
        {
            return m_Settings.get_SettingsData(SettingValueTypes.MINIMUM_SPREAD);
        }

        public double GetDaysToExpire(DateTime serverTime)
        {
            // Gives whole days plus a fraction: the minutes until expiry are divided by 1440
            // (minutes per day) and rounded to 4 places using Math.Round's default
            // round-half-to-even rule. For example, an expiry 36 hours after serverTime gives 2160
            // / 1440 = 1.5, and a serverTime past the expiry gives a negative count.
            return Math.Round(m_Settings.ExpirationDate.Subtract(serverTime).TotalMinutes / 1440, 4);
        }
    }
}
