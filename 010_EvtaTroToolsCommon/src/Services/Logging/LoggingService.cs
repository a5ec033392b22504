/*
 * A single shared instance is exposed through two static properties, typed as the narrower
 * IClientLoggingService and the fuller ILoggingService. It passes each message to every registered
 * ILogger, then raises Logged only if NotifyAboutChanges was set to true. The logger set is
 * static, and adding and logging both lock on one object. The set deduplicates by each logger's
 * equality, so adding an equal logger twice keeps one. After Dispose the set is nulled, and Log
 * returns before touching it.
 */
using System;
using MidebexLogger = EvtaTro.ProTrader.Model.Interfaces.ILogger;
using EvtaTro.Tools.Common.Services.Logging.Logger;
using System.Collections.Generic;

namespace EvtaTro.Tools.Common.Services.Logging
{
  public class LoggingService : ILoggingService, IClientLoggingService, IDisposable
  {
    private static readonly LoggingService m_Instance = new LoggingService();
    private static HashSet<ILogger> m_Loggers = new HashSet<ILogger>();
    private static readonly object loggersCollectionLock = new object();
    private bool m_NotifyAboutChanges;
    private bool m_Disposed;

    public event EventHandler<LogEventArgs> Logged;

    #region Contructor

    private LoggingService()
    {
    }

    #endregion

    #region Static Accesors

    public static IClientLoggingService Instance
    {
      get { return m_Instance; }
    }

    public static ILoggingService Extended
    {
      get { return m_Instance; }
    }

    #endregion

    #region IClientLoggingService Members

    public void Log(string logString)
    {
      Log(logString, false);
    }

    public void Log(Exception ex)
    {
      Log(ex, false);
    }

    /// <summary>
    /// Exceptions are logged as ex.ToString(), which includes the type, message and stack trace.
    /// </summary>
    public void Log(Exception ex, bool userVisible)
    {
      Log(ex.ToString(), userVisible);
    }

    #endregion

    #region ILoggingService Members

    /// <summary>
    /// Loggers are called while the lock is held, so an AddLogger call from another thread waits
    /// until every logger has finished. The event is raised after the lock is released.
    /// </summary>
    public void Log(string logString, bool userVisible)
    {
      if (m_Disposed)
      {
        return;
      }

      lock (loggersCollectionLock)
      {
        foreach (var logger in m_Loggers)
        {
          logger.Log(logString, userVisible);
        }
      }

      InvokeLoggedEvent(logString, userVisible);
    }

    public bool NotifyAboutChanges
    {
      set { m_NotifyAboutChanges = value; }
    }

    #endregion

    public void AddLogger(ILogger logger)
    {
      lock (loggersCollectionLock)
      {
        m_Loggers.Add(logger);
      }
    }

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    /// <summary>
    /// Loggers are disposed only when disposing is true, but the set is nulled and the flag set in
    /// both cases, so a second call does nothing.
    /// </summary>
    protected virtual void Dispose(bool disposing)
    {
      if (!m_Disposed)
      {
        if (disposing)
        {
          foreach (var logger in m_Loggers)
          {
            logger.Dispose();
          }
        }
        m_Loggers = null;
        m_Disposed = true;
      }
    }

    private void InvokeLoggedEvent(string logString, bool userVisible)
    {
      if (!m_NotifyAboutChanges)
      {
        return;
      }

      // Copying the delegate to a local means a handler removed between the null check and the
      // call cannot leave a null to invoke.
      EventHandler<LogEventArgs> handler = Logged;
      if (handler != null)
      {
        handler(this, new LogEventArgs(logString, userVisible));
      }
    }
  }
}
