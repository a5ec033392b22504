/*
 * Defines four distinct log levels, Extreme=0, Heavy=1, Normal=2 and None=3, plus many aliases
 * that share those values.
 */
namespace EvtaTro.ProTrader.Model.Interfaces
{
    public static class LoggerConstants
    {
        public enum LogLevel
        {
            Extreme, Heavy, Normal, None,
            /// <summary>
            /// Aliases share the same underlying values, so for example Error == Warning == Normal
            /// == 2. A switch cannot use two aliases of one value as case labels.
            /// </summary>
            TRACE = Extreme, Verbose = Extreme, DEBUG = Extreme, DEBUG_LEVEL = Extreme, FINE = Extreme, Diagnostic = Extreme, DEBUG_INFO = Extreme, levelBreakdown = Extreme, webReq = Extreme,
            Info = Heavy, INFORMATION = Heavy, Medium = Heavy,
            Warning = Normal, Error = Normal, Fatal = Normal
        };
    }
}
