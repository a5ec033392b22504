/*
 * Carries the "today" value that handlers may replace, defaulting to local midnight converted to
 * UTC when the instance is built.
 */
using System;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
   [Serializable]
   public class CustomTodayEventArgs
      : EventArgs
   {
      public DateTime Today
      {
         get { return fToday; }
         set { fToday = value; }
      }

      private DateTime fToday = DateTime.Today.ToUniversalTime();
   }
}
