using System;

namespace EvtaTro.Tools.Common.Services.Logging
{
    /// <summary>
    /// The overloads without a userVisible flag leave visibility to the implementation.
    /// </summary>
    public interface IClientLoggingService
    {
        /// <summary>
        /// Logs passed exception.
        /// </summary>
        /// <param name="ex">Exception to be logged.</param>
        void Log(Exception ex);

        /// <summary>
        /// Logs passed exception.
        /// </summary>
        /// <param name="ex">Exception to be logged.</param>
        /// <param name="userVisible">Specifies whether the exception is visibile to the user.</param>
        void Log(Exception ex, bool userVisible);

        /// <summary>
        /// Logs passed string.
        /// </summary>
        /// <param name="logString">String to be logged.</param>
        void Log(string logString);

        /// <summary>
        /// Logs passed string.
        /// </summary>
        /// <param name="logString">String to be logged.</param>
        /// <param name="userVisible">Specifies whether the string is visibile to the user.</param>
        void Log(string logString, bool userVisible);
    }
}
