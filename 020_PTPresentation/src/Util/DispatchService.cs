using System.Windows;
using System.Windows.Threading;
using System;

namespace PTPresentation.Util
{
    /// <summary>
    /// Utility class used to interact with the Dispatcher class.
    /// </summary>
    public static class DispatchService
    {
        /// <summary>
        /// Invokes the given action on user-interface thread. 
        /// </summary>
        /// <param name="action">Action to invoke.</param>
        /// <remarks>
        /// When you're unable to access the Dispatcher as a property in
        /// a class and that class needs to update the UI then this is the 
        /// method to use. If the Dispatcher is accessable as a property or
        /// if you're inside a class which derives from DispatcherObject 
        /// then we suggest using the BeginInvoke method on the dispatcher.
        /// This method has barely any overhead when invoked on the user-
        /// interface thread so it's safe to use.
        /// The private Dispatcher object is returned from
        /// the Application object for your convenience.
        /// Note that this action is executed synchronously with the 
        /// normal priority (as passed to the Dispatcher.Invoke method).
        /// </remarks>
        public static void InvokeOnUiThread(Action action)
        {
            // Requires a running WPF Application; Application.Current is null otherwise, and this
            // line throws.
            Dispatcher dispatcher = Application.Current.Dispatcher;
            // Already on the UI thread, or without a dispatcher, the action runs inline on the
            // calling thread.
            if(null != dispatcher && !dispatcher.CheckAccess())
            {
                // Blocks the caller until the action has run, and exceptions from the action are
                // rethrown here. Calling this from a thread the UI thread is waiting on deadlocks.
                dispatcher.Invoke(action, DispatcherPriority.Normal);
                return;
            }

            action.Invoke();
        }

        /// <summary>
        /// Invokes the given action asynchronously on user-interface thread. 
        /// </summary>
        /// <param name="action">Action to invoke.</param>
        /// <remarks>
        /// When you're unable to access the Dispatcher as a property in
        /// a class and that class needs to update the UI then this is the 
        /// method to use. If the Dispatcher is accessable as a property or
        /// if you're inside a class which derives from DispatcherObject 
        /// then we suggest using the BeginInvoke method on the dispatcher.
        /// The private Dispatcher object is returned from
        /// the Application object for your convenience.
        /// Note that this action is executed asynchronously with the 
        /// normal priority (as passed to the Dispatcher.BeginInvoke method).
        /// </remarks>
        public static void BeginInvokeOnUiThread(Action action)
        {
            Dispatcher dispatcher = Application.Current.Dispatcher;
            if (null != dispatcher && !dispatcher.CheckAccess())
            {
                // Returns at once; the action runs later, so its exceptions surface on the UI
                // thread, not in the caller.
                dispatcher.BeginInvoke(action, DispatcherPriority.Normal);
                return;
            }

            // On the UI thread the action is not queued: it completes before this method returns.
            action.Invoke();
        }
    }
}
