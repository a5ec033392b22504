using System;

namespace EvtaTro.Tools.Common.Services.Logging.Logger
{
    /// <summary>
    /// Provides basic logger functions.
    /// </summary>
    public interface ILogger : IDisposable
    {
        /// <summary>
        /// Logs passed string.
        /// </summary>
        /// <param name="logString">String that is logged.</param>
        /// <param name="userVisible">Specifies whether the exception is visibile to the user.</param>
        void Log(string logString, bool userVisible);

        /// <summary>
        /// Cleans log source.
        /// </summary>
        void CleanUp();
    }
}
