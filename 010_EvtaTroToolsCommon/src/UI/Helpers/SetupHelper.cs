/*
 * Builds the symbol and tenor arrays used by selectors, taking company symbols and configured
 * tenors from the trader service and formatting tenor dates through the language service. Each
 * setup method returns the array and hands back its first entry as the default selection through
 * an out parameter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using FxBPricesInterfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;

namespace EvtaTro.Tools.Common.UI.Helpers
{
    public class SetupHelper
    {
        #region Fields

        private readonly IEvtaTroTraderService m_EvtaTroTraderService;
        private readonly ILanguageService m_LanguageService;

        #endregion

        public SetupHelper(IEvtaTroTraderService evtaTroTraderService, ILanguageService languageService)
        {
            m_EvtaTroTraderService = evtaTroTraderService;
            m_LanguageService = languageService;
        }

        #region SetupSymbols

        public SymbolData[] SetupSymbols(out SymbolData selectedSymbol)
        {
            return SetupSymbols(null, null, out selectedSymbol);
        }

        /// <summary>
        /// Optional first and last entries bracket the service's symbols, and indices run
        /// consecutively from 0: with a first symbol and three service symbols, the first is reset
        /// to 0, the service symbols get 1, 2 and 3, and the last symbol is reset to 4.
        /// </summary>
        public SymbolData[] SetupSymbols(SymbolData firstSymbol, SymbolData lastSymbol, out SymbolData selectedSymbol)
        {
            IList<SymbolData> symbols = new List<SymbolData>();

            if (firstSymbol != null)
            {
                firstSymbol.ResetValue(0);
                symbols.Add(firstSymbol);
            }

            Symbol[] availableSymbols = m_EvtaTroTraderService.GetCompanySymbols();
            for(int i = 0; i < availableSymbols.Length; i++)
            {
                int index = firstSymbol == null
                                ? i
                                : i + 1;

                symbols.Add(new SymbolData(availableSymbols[i].LongSymbol, index, availableSymbols[i].ShortSymbol));
            }

            if (lastSymbol != null)
            {
                lastSymbol.ResetValue(symbols.Count);
                symbols.Add(lastSymbol);
            }

            // With no entries at all the array is empty and the selection is null.
            selectedSymbol = symbols.FirstOrDefault();

            return symbols.ToArray();
        }
        #endregion

        #region SetupTenors

        public TenorData[] SetupTenors(SymbolData symbol, out TenorData selectedTenor)
        {
            IList<TenorData> tenorData = new List<TenorData>();
            var priceSettings = m_EvtaTroTraderService.GetCurrentPrice(symbol.Symbol).ConfiguredTenors;
			foreach (IPricesSettings tenor in priceSettings)
			{
                tenorData.Add(new TenorData(m_LanguageService.FormatDate(tenor.ExpirationDate, m_LanguageService.GetString("other.format.option.sheet.date.pattern")), tenor.ExpirationDate, tenor.Tenor));
            }

            // First throws when the symbol has no configured tenors, unlike the FirstOrDefault
            // used for symbols.
            selectedTenor = tenorData.First();

            return tenorData.ToArray();
        }

        /// <summary>
        /// Rebuilds the tenors so captions follow the current date pattern and discards the default
        /// selection.
        /// </summary>
        public TenorData[] UpdateTenorsLocalization(SymbolData symbol)
        {
            TenorData selectedTenor;
            return SetupTenors(symbol, out selectedTenor);
        }
        #endregion
    }
}
