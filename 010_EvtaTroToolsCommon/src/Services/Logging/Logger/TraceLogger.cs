/*
 * Sends log messages to the System.Diagnostics.Trace listeners and prefixes user-visible ones with
 * "(MessageBox popup)"; CleanUp and Dispose do nothing.
 */
using System.Diagnostics;

namespace EvtaTro.Tools.Common.Services.Logging.Logger
{
  public class TraceLogger : ILogger
  {
    #region ILogger Members

    public void Log(string logString, bool userVisible)
    {
      if (userVisible)
      {
        Trace.WriteLine("(MessageBox popup) " + logString);
      }
      else
      {
        Trace.WriteLine(logString);
      }
    }

    public void CleanUp()
    {
    }

    public void Dispose()
    {
    }

    #endregion
  }
}
