using System;
using EvtaTro.Tools.Common.Services.Logging.Logger;

namespace EvtaTro.Tools.Common.Services.Logging
{
    /// <summary>
    /// Provides different ways of logging.
    /// </summary>
    public interface ILoggingService : IClientLoggingService, IDisposable
    {
        /// <summary>
        /// Logged event.
        /// </summary>
        event EventHandler<LogEventArgs> Logged;

        /// <summary>
        /// Specifies whether someone is listening for log changes.
        /// </summary>
        bool NotifyAboutChanges { set; }

        /// <summary>
        /// Adds a logger to the logger list.
        /// </summary>
        /// <param name="logger">Logger to be added.</param>
        void AddLogger(ILogger logger);
    }
}
