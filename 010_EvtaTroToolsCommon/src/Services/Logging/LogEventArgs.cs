/*
 * Carries one log message and its user-visible flag as the payload of LoggingService's Logged
 * event; both values are fixed at construction.
 */
using System;

namespace EvtaTro.Tools.Common.Services.Logging
{
  public class LogEventArgs : EventArgs
  {
    private readonly bool m_UserVisible;
    private readonly string m_LogString;

    public LogEventArgs(string logString, bool userVisible)
    {
      m_LogString = logString;
      m_UserVisible = userVisible;
    }

    public string LogString
    {
      get { return m_LogString; }
    }

    public bool UserVisible
    {
      get { return m_UserVisible; }
    }
  }
}
