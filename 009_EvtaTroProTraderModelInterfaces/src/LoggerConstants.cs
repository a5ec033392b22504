namespace EvtaTro.ProTrader.Model.Interfaces
{
    public static class LoggerConstants
    {
        /// <summary>
        /// Levels run from Extreme through Heavy and Normal to None.
        /// </summary>
        public enum LogLevel { Extreme, Heavy, Normal, None };
    }
}
