/*
 * Wraps a trader service so a caller can override selected answers: the two trader flags, where
 * the risk manager report comes from and for which date, and the last price returned by price
 * services. A flag counts as overridden only after its Configure method has been called; until
 * then the wrapped service answers.
 */
using EvtaTro.Tools.Common.Services.Common;
using EvtaTro.Tools.Common.Services.FxPrices;
using System;
using System.IO;

namespace EvtaTro.Tools.Common.Services.EvtaTroTrader
{
    public class EvtaTroTraderConfigurableService : EvtaTroTraderDecoratedService
    {
        private bool m_ConfiguredIsBTTCashTrader;

        private bool m_ConfiguredIsUnitTrade;
        /// <summary>
        /// Set by the Configure methods and never cleared, so once a flag is overridden the wrapped
        /// value is not consulted again.
        /// </summary>
        private bool m_UseConfiguredIsBTTCashTrader;
        private bool m_UseConfiguredIsUnitTrade;

        public EvtaTroTraderConfigurableService(IEvtaTroTraderService service) : base(service)
        {
            // MinValue marks that no historic date is set, which GetRiskManagerReport checks.
            HistoricDate = DateTime.MinValue;
        }

        public bool UseServerReport
        {
            // A null or empty file path means the report comes from the service rather than from a
            // file.
            get { return string.IsNullOrEmpty(RiskManagerReportFile); }
        }

        public double Last { get; set; }
        public DateTime HistoricDate { get; set; }
        public string RiskManagerReportFile { get; set; }

        public void ConfigureIsBTTCashTrader(bool value)
        {
            m_ConfiguredIsBTTCashTrader = value;
            m_UseConfiguredIsBTTCashTrader = true;
        }

        public void ConfigureIsUnitTrade(bool value)
        {
            m_ConfiguredIsUnitTrade = value;
            m_UseConfiguredIsUnitTrade = true;
        }

        public override bool IsBTTCashTrader
        {
            get
            {
                if (!m_UseConfiguredIsBTTCashTrader)
                    return base.IsBTTCashTrader;
                return m_ConfiguredIsBTTCashTrader;
            }
        }

        public override bool IsUnitTrade
        {
            get
            {
                if (!m_UseConfiguredIsUnitTrade)
                    return base.IsUnitTrade;
                return m_ConfiguredIsUnitTrade;
            }
        }

        public override string GetRiskManagerReport(DateTime dateTime)
        {
            if (UseServerReport)
            {
                // With no historic date the caller's date is passed on; otherwise HistoricDate
                // replaces it.
                if (HistoricDate == DateTime.MinValue)
                    return Service.GetRiskManagerReport(dateTime);
                return Service.GetRiskManagerReport(HistoricDate);
            }
            // The file path is resolved through RelativeFilePathProvider, and the whole file is
            // returned as the report text.
            RelativeFilePathProvider filePathProvider = new RelativeFilePathProvider(RiskManagerReportFile);
            using (StreamReader reader = new StreamReader(filePathProvider.FilePath))
            {
                return reader.ReadToEnd();
            }
        }

        public override IPricesService GetPricesService(string symbol)
        {
            // Each call wraps a fresh prices service with the current Last; a Last of 0 leaves the
            // wrapped last price in effect.
            return new PricesConfigurableService(base.GetPricesService(symbol)) {Last = Last};
        }
    }
}
