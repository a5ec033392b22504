/*
 * Lets a view call a public view model method by name from an event trigger. Invoke passes on only
 * routed events raised by the attached element itself. InvokeMethod then climbs the visual tree
 * from that element and calls MethodName on the nearest DataContext that has a public method of
 * that name, throwing InvalidOperationException when none does.
 */
using System;
using System.Windows.Interactivity;
using System.Reflection;
using System.Windows;
using System.Windows.Media;

namespace PTPresentation.Util
{
    class DataContextMethodViewActionBinder : TriggerAction<DependencyObject>
    {
        public string MethodName { get; set; }

        protected override void OnAttached()
        {
        }

        /// <summary>
        /// A routed event bubbling up from a child element carries the child as OriginalSource, so
        /// it is ignored here; only the element's own event reaches InvokeMethod.
        /// </summary>
        protected override void Invoke(object o)
        {
            var view = AssociatedObject as FrameworkElement;
            if (view == null) return;
            if (!(o is RoutedEventArgs)) return;
            if (view != ((RoutedEventArgs)o).OriginalSource) return;
            InvokeMethod();
        }

        public void InvokeMethod()
        {
            if (AssociatedObject == null) throw new InvalidOperationException(string.Format("Action Invoke failed: AssociatedObject is null. Method to invoke: '{0}'", MethodName));

            FrameworkElement view;
            bool methodFound = false;
            view = AssociatedObject as FrameworkElement;

            // go up in visual tree and iterate data contexts..
            // the nearest data context that has the method gets the call.
            object parameter = view.DataContext;
            object last = null;

            // Elements with a null DataContext are skipped, and the walk ends at the first visual
            // parent that is not a FrameworkElement.
            while (view != null)
            {
                object dataSource = view.DataContext;
                if (dataSource == null || dataSource.Equals(last))
                {
                    view = VisualTreeHelper.GetParent(view) as FrameworkElement;
                    continue;
                }

                MethodInfo method = dataSource.GetType().GetMethod(MethodName);
                if (method == null)
                {
                    view = VisualTreeHelper.GetParent(view) as FrameworkElement;
                    continue;
                }
                // A one-parameter method receives the starting element's DataContext, for example
                // an item's view model when the method lives on a parent's view model; any other
                // method is called with no arguments.
                if (method.GetParameters().Length == 1)
                    method.Invoke(dataSource, new object[] { parameter });
                else
                    method.Invoke(dataSource, null);
                methodFound = true;
                break;
            }

            // If no method was invoked we have an error in the ViewModel
            if (!methodFound)
                throw new InvalidOperationException(string.Format("Action Invoke failed: data context does not contain a method '{0}'", MethodName));
        }
    }
}
