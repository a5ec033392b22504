/*
 * Holds the names of configuration settings under Config. Each constant's value is identical to
 * its own name, so code can refer to a setting by symbol instead of repeating a string literal.
 */
namespace EvtaTro.Tools.Common.Data
{
    public static class Constants
    {
        /// <summary>
        /// Nested so that call sites read Constants.Config.key; a new key should keep its value
        /// equal to its name so lookups stay consistent.
        /// </summary>
        public static class Config
        {
            public const string btLogin = "btLogin";
            public const string btPassword = "btPassword";
            public const string btAppPrefix = "btAppPrefix";
            public const string btStylesPath = "btStylesPath";
            public const string btConfigurationPath = "btConfigurationPath";
            public const string btAppDataFolder = "btAppDataFolder";
            public const string btAppDataStylesFile = "btAppDataStylesFile";
            public const string btAppDataConfigurationFile = "btAppDataConfigurationFile";
            public const string useAppDataFiles = "useAppDataFiles";
            public const string debug = "debug";
            public const string firstControlToLoad = "firstControlToLoad";
            public const string btRiskManagerSimulatedFile = "btRiskManagerSimulatedFile";
            public const string riskManagerReportFile = "riskManagerReportFile";
            public const string btHistoryDate = "btHistoryDate";
            public const string useCurrentTimeInSpinDateEdit = "useCurrentTimeInSpinDateEdit";
            public const string showExecuteConfirmationMessage = "showExecuteConfirmationMessage";
            public const string useMockLanguageService = "useMockLanguageService";
        }
    }
}
