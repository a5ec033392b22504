/*
 * Raises collection-change notifications on a WPF dispatcher thread when any subscriber is a
 * DispatcherObject. OnCollectionChanged takes the dispatcher of the first such subscriber; if the
 * current thread lacks access to it, the method re-enters itself through that dispatcher,
 * otherwise it calls each handler in turn.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using System.Windows.Threading;

namespace PTPresentation.Util
{
    public class MTObservableCollection<T> : ObservableCollection<T>
    {
        public override event NotifyCollectionChangedEventHandler CollectionChanged;

        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            // Copying the delegate to a local fixes the set of handlers for this raise, so
            // subscriptions changed meanwhile don't affect it.
            NotifyCollectionChangedEventHandler CollectionChanged = this.CollectionChanged;
            if (CollectionChanged != null)
            {
                // Walk thru invocation list
                var dispatcher = (from NotifyCollectionChangedEventHandler nh in CollectionChanged.GetInvocationList()
                                  let dpo = nh.Target as DispatcherObject
                                  where dpo != null
                                  select dpo.Dispatcher).FirstOrDefault();

                // Only the first dispatcher found is checked; with no DispatcherObject subscriber,
                // handlers run on the calling thread.
                if (dispatcher != null && dispatcher.CheckAccess() == false)
                {
                    // Invoke blocks until the handlers finish; in the re-entered call CheckAccess
                    // is true, so the direct loop runs.
                    dispatcher.Invoke(DispatcherPriority.DataBind, (Action)(() => this.OnCollectionChanged(e)));
                }
                else
                    foreach (NotifyCollectionChangedEventHandler nh in CollectionChanged.GetInvocationList())
                        nh.Invoke(this, e);
            }
        }

    }
}
