/*
 * Adapts the external logger (aliased MidebexLogger) to this library's ILogger. Every message is
 * written at TRACE level, and user-visible ones get a "(MessageBox popup)" prefix. Equality and
 * hash code follow the wrapped logger, so two adapters around the same logger are equal; a HashSet
 * of loggers then keeps only one of them. Dispose drops the wrapped reference, and after that Log
 * writes nothing.
 */
using MidebexLogger = EvtaTro.ProTrader.Model.Interfaces.ILogger;
using EvtaTro.ProTrader.Model.Interfaces;
using System;

namespace EvtaTro.Tools.Common.Services.Logging.Logger
{
  public class MidebexLoggerAdapter : ILogger
  {
    private MidebexLogger m_Logger;
    private bool m_Disposed;

    public MidebexLoggerAdapter(MidebexLogger logger)
    {
      m_Logger = logger;
    }

    #region Equality Members

    public override bool Equals(Object obj)
    {
      return Equals(obj as MidebexLoggerAdapter);
    }

    public bool Equals(MidebexLoggerAdapter obj)
    {
      if (obj == null)
        return false;
      if (ReferenceEquals(obj, this))
        return true;
      // object.Equals also treats two adapters with null loggers as equal, for example after both
      // have been disposed.
      return object.Equals(obj.m_Logger, m_Logger);
    }

    public override int GetHashCode()
    {
      // Once Dispose has nulled the logger, the hash falls back to the object's own hash. An
      // adapter's hash therefore changes if it is disposed while still stored in a hash set.
      if (m_Logger != null)
      {
        return m_Logger.GetHashCode();
      }

      return base.GetHashCode();
    }

    #endregion

    #region ILogger Members

    public void Log(string logString, bool userVisible)
    {
      if (m_Logger != null)
      {
        if (userVisible)
        {
          m_Logger.WriteToLog("(MessageBox popup) " + logString, LoggerConstants.LogLevel.TRACE);
        }
        else
        {
          m_Logger.WriteToLog(logString, LoggerConstants.LogLevel.TRACE);
        }
      }
    }

    #endregion

    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    public void CleanUp()
    {
    }

    protected virtual void Dispose(bool disposing)
    {
      if (!m_Disposed)
      {
        m_Logger = null;
        m_Disposed = true;
      }
    }
  }
}
