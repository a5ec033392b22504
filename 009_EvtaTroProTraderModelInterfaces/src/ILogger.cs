/*
 * Declares a single logging call that takes a message and a LoggerConstants level.
 */
using System;

namespace EvtaTro.ProTrader.Model.Interfaces
{
    public interface ILogger
    {
        void WriteToLog(String message, LoggerConstants.LogLevel logLevel);
    }
}
