/*
 * Runs a delegate on a thread-pool thread through the delegate BeginInvoke pattern. When the
 * delegate finishes, any exception it threw is passed to the optional callback on that completion
 * path.
 */
using System;
using System.Windows.Forms;
using EvtaTro.Tools.Common.Services.Logging;

namespace EvtaTro.Tools.Common.Utils
{
    public class AsyncHelper
    {
        #region Fields

        private readonly MethodInvoker m_Method;
        /// <summary>
        /// Written by the wrapper on the worker thread and read in AsyncCallback after EndInvoke.
        /// </summary>
        private Exception m_UnhandledException;

        private readonly Action<Exception> m_OnUnhandledException;

        #endregion

        public AsyncHelper(MethodInvoker method)
            :this(method, null)
        {
            
        }

        public AsyncHelper(MethodInvoker method, 
                           Action<Exception> onUnhandledException)
        {
            m_Method = method;
            m_OnUnhandledException = onUnhandledException;
        }

        public void Execute()
        {
            // Exceptions are caught inside the wrapper, so EndInvoke does not rethrow them; they
            // are passed on through m_UnhandledException instead.
            MethodInvoker invoker = new MethodInvoker(() =>
                                                       {
                                                           try
                                                           {
                                                               m_Method();
                                                           }
                                                           catch (Exception ex)
                                                           {
                                                               m_UnhandledException = ex;
                                                           }
                                                       });

            // The wrapper is passed as the state so the callback can call EndInvoke on the same
            // delegate.
            invoker.BeginInvoke(AsyncCallback, invoker);
        }

        private void AsyncCallback(IAsyncResult ar)
        {
            ((MethodInvoker)ar.AsyncState).EndInvoke(ar);

            if (m_UnhandledException != null &&
                            m_OnUnhandledException != null)
            {
                m_OnUnhandledException(m_UnhandledException);
            }
        }
    }
}
