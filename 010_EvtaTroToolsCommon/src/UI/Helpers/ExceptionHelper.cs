/*
 * Extension method that writes an exception's full ToString text to the shared logging service,
 * prefixed with "[Unhandled Exception]".
 */
using System;
using EvtaTro.Tools.Common.Services.Logging;

namespace EvtaTro.Tools.Common.UI.Helpers
{
    public static class ExceptionHelper
    {
        #region ProcessUnhandledException

        public static void ProcessUnhandledException(this Exception ex)
        {
            LoggingService.Instance.Log("[Unhandled Exception] " + ex.ToString(), true);
        }
        #endregion
    }
}
