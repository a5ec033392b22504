#region Using

using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Markup;
using System.Windows.Media;

using PTPresentation.ViewModels;

#endregion

namespace PTPresentation.Util
{
    public static class WpfHelper
    {

        /// <summary>
        /// This method recursively walks up the VisualTree to find the first ancestor of the specified type
        /// </summary>
        public static T FindAncestorParent<T>(this DependencyObject child) where T : DependencyObject
        {
            //get parent item
            DependencyObject parentObject = GetParentObject(child);

            //we've reached the end of the tree
            if (parentObject == null) return null;

            //check if the parent matches the type we're looking for
            T parent = parentObject as T;
            // The search starts at the parent, never at child itself, and stops at the first
            // match.
            if (parent != null)
                return parent;
            else
                return parentObject.FindAncestorParent<T>();
        }

        /// <summary>
        /// This method is an alternative to WPF's
        /// <see cref="VisualTreeHelper.GetParent"/> method, which also
        /// supports content elements. Keep in mind that for content element,
        /// this method falls back to the logical tree of the element.
        /// </summary>
        public static DependencyObject GetParentObject(this DependencyObject child)
        {
            if (child == null) return null;
            ContentElement contentElement = child as ContentElement;

            // A ContentElement is not a Visual, so VisualTreeHelper.GetParent cannot be used on
            // it. Its content parent is tried first, then its logical parent.
            if (contentElement != null)
            {
                DependencyObject parent = ContentOperations.GetParent(contentElement);
                if (parent != null) return parent;

                FrameworkContentElement fce = contentElement as FrameworkContentElement;
                return fce != null ? fce.Parent : null;
            }

            // The logical Parent wins over the visual parent. Template parts have a null Parent
            // and fall through to the visual tree.
            FrameworkElement frameworkElement = child as FrameworkElement;
            if (frameworkElement != null)
            {
                DependencyObject parent = frameworkElement.Parent;
                if (parent != null) return parent;
            }

            return VisualTreeHelper.GetParent(child);
        }

        /// <summary>
        /// Returns an element that can be used to interact with it at a specified
        /// point in the visual tree, usually the mouse's current position
        /// </summary>
        /// <param name="reference">The visual reference</param>
        /// <param name="point">The point</param>
        /// <typeparam name="T">The type of parent element desired</typeparam>
        public static T FindFromPoint<T>(UIElement reference, Point point) where T : DependencyObject
        {
            // The point is relative to reference, and only elements visible to hit testing can be
            // found.
            DependencyObject element = reference.InputHitTest(point) as DependencyObject;
            if (element == null) return null;

            if (element is T) return (T)element;

            return element.FindAncestorParent<T>();
        }

        /// <summary>
        /// Returns the first record with the specified ObservableCollection
        /// </summary>
        /// <param name="observableCollection">the collection to search</param>
        public static T FirstInView<T>(this System.Collections.ObjectModel.ObservableCollection<T> observableCollection)
        {
            // Follows the default view, so any sorting and filtering on that view decide which
            // item is first.
            var enumerator = CollectionViewSource.GetDefaultView(observableCollection).GetEnumerator();
            if (!enumerator.MoveNext()) return default(T);
            return (T)enumerator.Current;
        }

        public static System.Drawing.Color GetDrawingColor(System.Windows.Media.Color foreColor)
        {
            // Copies all four channels, alpha included, unchanged.
            return System.Drawing.Color.FromArgb(foreColor.A, foreColor.R, foreColor.G, foreColor.B);
        }

        private static System.Drawing.FontStyle GetDrawingFontStyle()
        {
            // Only Italic and Normal are mapped; any other style gives Regular. Bold is added only
            // for exactly FontWeights.Bold, so SemiBold stays unbolded.
            if (TicketViewStyle.Instance.LabelFontStyle.Equals(FontStyles.Italic))
                if (TicketViewStyle.Instance.LabelFontWeight.Equals(System.Windows.FontWeights.Bold))
                    return System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic;
                else
                    return System.Drawing.FontStyle.Italic;
            else if (TicketViewStyle.Instance.LabelFontStyle.Equals(FontStyles.Normal))
                if (TicketViewStyle.Instance.LabelFontWeight.Equals(System.Windows.FontWeights.Bold))
                    return System.Drawing.FontStyle.Bold;
                else
                    return System.Drawing.FontStyle.Regular;

            return System.Drawing.FontStyle.Regular;
        }


        /// <summary>
        /// Depth-first search by Name in visual child order. The parent itself is not checked, and
        /// null is returned when nothing matches.
        /// </summary>
        public static FrameworkElement FindChildElement(this DependencyObject parent, string childName)
        {
            return FindChildElementStartingFromLevel(parent, childName, 0);
        }

        private static FrameworkElement FindChildElementStartingFromLevel(DependencyObject parent, string childName, int level)
        {
            int iChildrenCount = VisualTreeHelper.GetChildrenCount(parent);
            FrameworkElement theChild = null;

            for (int i = 0; i < iChildrenCount; i++)
            {
                FrameworkElement element = VisualTreeHelper.GetChild(parent, i) as FrameworkElement;

                if (element != null)
                {
                    // A matching name is returned before its subtree is searched.
                    if (element.Name == childName)
                    {
                        theChild = element;
                        break;
                    }
                    else if (VisualTreeHelper.GetChildrenCount(element) > 0)
                    {
                        theChild = FindChildElementStartingFromLevel(element, childName, level + 1);
                        if (theChild != null)
                            break;
                    }
                }
            }
            return theChild;
        }


    }
}
