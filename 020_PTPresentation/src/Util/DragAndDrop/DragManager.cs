/*
 * Wires drag and drop onto WPF elements. DragManager watches the mouse on a source element and,
 * once a press turns into a drag, runs the drag through the first provider that accepts it.
 * DropManager passes a target's drag events to consumers according to their action flags.
 * DefaultAdorner draws the ghost image a provider may ask for, and Utilities walks up the element
 * tree. The press and move handlers share pressPosition, which is set on button down and cleared
 * on button up or once a drag starts.
 */
using System.Windows;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;

namespace PTPresentation.Util.DragAndDrop
{
    /// <summary>
    /// Starts a drag from the source element once the pressed mouse has moved past the system drag distance, with
    /// the first provider that supports the press point (checked then, so a click has already selected its item).
    /// </summary>
    public class DragManager
    {
        readonly UIElement source;
        readonly IDataProvider[] dataProviders;
        Point? pressPosition;
        object pressOriginalSource;

        public DragManager(UIElement source, params IDataProvider[] dataProviders)
        {
            this.source = source;
            this.dataProviders = dataProviders;
            source.PreviewMouseLeftButtonDown += (s, e) =>
            {
                // Preview events tunnel, so the source records the press before a child element
                // under it can handle the event.
                pressPosition = e.GetPosition(source);
                pressOriginalSource = e.OriginalSource;
            };
            source.PreviewMouseLeftButtonUp += (s, e) => pressPosition = null;
            source.PreviewMouseMove += Source_PreviewMouseMove;
        }

        void Source_PreviewMouseMove(object sender, MouseEventArgs e)
        {
            if (pressPosition == null || e.LeftButton != MouseButtonState.Pressed)
                return;
            var start = pressPosition.Value;
            var delta = e.GetPosition(source) - start;
            // No drag starts until the pointer leaves the system drag box on at least one axis;
            // with both minimums at 4, a move of (3, -3) waits and a move of (4, 0) starts the
            // drag.
            if (System.Math.Abs(delta.X) < SystemParameters.MinimumHorizontalDragDistance
                && System.Math.Abs(delta.Y) < SystemParameters.MinimumVerticalDragDistance)
                return;
            // Cleared before the drag so one press starts at most one drag, since DoDragDrop below
            // does not return until the drop ends.
            pressPosition = null;

            IDataProvider provider = null;
            foreach (var candidate in dataProviders)
            {
                // The element the handler is attached to is passed as both container and object,
                // while the press's original source and point let the provider decide; among
                // several matches, array order decides.
                if (candidate.IsSupportedContainerAndObject(true, sender, sender, pressOriginalSource, start))
                {
                    provider = candidate;
                    break;
                }
            }
            if (provider == null)
                return;
            provider.StartPosition = start;

            var data = new DataObject();
            provider.SetData(ref data);
            if ((provider.DataProviderActions & DataProviderActions.QueryContinueDrag) != 0)
                source.QueryContinueDrag += provider.DragSource_QueryContinueDrag;
            if ((provider.DataProviderActions & DataProviderActions.GiveFeedback) != 0)
                source.GiveFeedback += provider.DragSource_GiveFeedback;
            if (provider.AddAdorner && source is FrameworkElement element)
                provider.DragAdorner = new DefaultAdorner(source, element);
            if (provider.NeedsCaptureMouse)
                source.CaptureMouse();
            try
            {
                // Blocks until the user drops or cancels, then returns the effect the target
                // chose.
                var result = DragDrop.DoDragDrop(source, data, provider.AllowedEffects);
                if ((provider.DataProviderActions & DataProviderActions.DoDragDrop_Done) != 0)
                    provider.DoDragDrop_Done(result);
            }
            finally
            {
                // Undone in finally, so handlers, the adorner and the mouse capture are cleared
                // even if the drag throws.
                source.QueryContinueDrag -= provider.DragSource_QueryContinueDrag;
                source.GiveFeedback -= provider.DragSource_GiveFeedback;
                provider.DragAdorner?.Detach();
                provider.DragAdorner = null;
                if (provider.NeedsCaptureMouse)
                    source.ReleaseMouseCapture();
            }
        }
    }

    /// <summary>Sends the drag events of the target element to the consumers that ask for them.</summary>
    public class DropManager
    {
        public DropManager(UIElement target, params IDataConsumer[] dataConsumers)
        {
            target.AllowDrop = true;
            // Each drag event goes, in array order, to every consumer whose flags include that
            // event.
            target.DragEnter += (s, e) => Dispatch(dataConsumers, DataConsumerActions.DragEnter, c => c.DropTarget_DragEnter(s, e));
            target.DragOver += (s, e) => Dispatch(dataConsumers, DataConsumerActions.DragOver, c => c.DropTarget_DragOver(s, e));
            target.Drop += (s, e) => Dispatch(dataConsumers, DataConsumerActions.Drop, c => c.DropTarget_Drop(s, e));
            target.DragLeave += (s, e) => Dispatch(dataConsumers, DataConsumerActions.DragLeave, c => c.DropTarget_DragLeave(s, e));
        }

        static void Dispatch(IDataConsumer[] consumers, DataConsumerActions action, System.Action<IDataConsumer> call)
        {
            foreach (var consumer in consumers)
                if ((consumer.DataConsumerActions & action) != 0)
                    call(consumer);
        }
    }

    /// <summary>A see-through copy of the dragged element drawn over the source while dragging.</summary>
    public class DefaultAdorner : Adorner
    {
        readonly Rectangle child;
        readonly AdornerLayer layer;

        public DefaultAdorner(UIElement adornedElement, FrameworkElement shown) : base(adornedElement)
        {
            child = new Rectangle
            {
                Width = shown.ActualWidth,
                Height = shown.ActualHeight,
                Fill = new VisualBrush(shown) { Opacity = 0.5 },
                IsHitTestVisible = false
            };
            AddVisualChild(child);
            // Not hit-testable, so the ghost image never sits between the pointer and the element
            // below it during drop hit-testing.
            IsHitTestVisible = false;
            // When no adorner layer lies above the element, nothing is shown and Detach does
            // nothing.
            layer = AdornerLayer.GetAdornerLayer(adornedElement);
            layer?.Add(this);
        }

        public void Detach()
        {
            layer?.Remove(this);
        }

        protected override int VisualChildrenCount => 1;

        protected override Visual GetVisualChild(int index) => child;

        protected override Size MeasureOverride(Size constraint)
        {
            child.Measure(constraint);
            return child.DesiredSize;
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            child.Arrange(new Rect(finalSize));
            return finalSize;
        }
    }

    public static class Utilities
    {
        /// <summary>The element itself or its nearest visual ancestor of type T, or null.</summary>
        public static T FindParentControlIncludingMe<T>(DependencyObject element) where T : DependencyObject
        {
            while (element != null && !(element is T))
                element = element is Visual ? VisualTreeHelper.GetParent(element) : LogicalTreeHelper.GetParent(element);
            return element as T;
        }
    }
}
