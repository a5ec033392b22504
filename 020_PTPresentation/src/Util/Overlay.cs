/*
 * Shows an extra element above a control without changing the control's layout. Overlay hosts
 * normal content and, when IsOverlayContentVisible changes, rebuilds a UIElementAdorner that holds
 * OverlayContent in the adorner layer. The caller's OverlayVisitor sees the new adorner first and
 * can refuse it. OverlayPositioner chooses where the overlay goes at each arrange pass.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;

namespace Utility
{
    /// <summary>
    /// Shows its Content and, while IsOverlayContentVisible, draws OverlayContent above it in the adorner layer.
    /// OverlayVisitor may prepare (or veto) the overlay before it shows; OverlayPositioner places it.
    /// </summary>
    public class Overlay : ContentControl
    {
        public static readonly DependencyProperty OverlayContentProperty = DependencyProperty.Register(
            "OverlayContent", typeof(UIElement), typeof(Overlay));

        public static readonly DependencyProperty IsOverlayContentVisibleProperty = DependencyProperty.Register(
            "IsOverlayContentVisible", typeof(bool), typeof(Overlay),
            new PropertyMetadata(false, (d, e) => ((Overlay)d).UpdateAdorner()));

        UIElementAdorner adorner;

        public UIElement OverlayContent
        {
            get { return (UIElement)GetValue(OverlayContentProperty); }
            set { SetValue(OverlayContentProperty, value); }
        }

        public bool IsOverlayContentVisible
        {
            get { return (bool)GetValue(IsOverlayContentVisibleProperty); }
            set { SetValue(IsOverlayContentVisibleProperty, value); }
        }

        public Func<UIElementAdorner, bool> OverlayVisitor { get; set; }

        public Func<UIElementAdorner, Rect, Rect> OverlayPositioner { get; set; }

        void UpdateAdorner()
        {
            var layer = AdornerLayer.GetAdornerLayer(this);
            // With no adorner layer above the control, nothing changes and any existing adorner
            // stays.
            if (layer == null)
                return;
            // The old adorner is removed first, so at most one overlay shows, and it is disposed
            // so its element can take a new visual parent.
            if (adorner != null)
            {
                layer.Remove(adorner);
                adorner.Dispose();
                adorner = null;
            }
            if (!IsOverlayContentVisible || OverlayContent == null)
                return;
            var shown = new UIElementAdorner(this, OverlayContent);
            // A visitor that returns false discards the adorner, so no overlay is shown.
            if (OverlayVisitor != null && !OverlayVisitor(shown))
            {
                shown.Dispose();
                return;
            }
            adorner = shown;
            layer.Add(adorner);
        }

        /// <summary>An adorner that hosts one element, m_element, sized to its content and placed by the positioner.</summary>
        public class UIElementAdorner : Adorner
        {
            public UIElement m_element;
            readonly Overlay owner;

            public UIElementAdorner(Overlay owner, UIElement element) : base(owner)
            {
                this.owner = owner;
                m_element = element;
                AddVisualChild(element);
            }

            internal void Dispose()
            {
                // An element can have only one visual parent, so it must be detached here before
                // another adorner or panel can host it.
                RemoveVisualChild(m_element);
            }

            protected override int VisualChildrenCount => 1;

            protected override Visual GetVisualChild(int index) => m_element;

            protected override Size MeasureOverride(Size constraint)
            {
                // Measured with unlimited space, so DesiredSize is the content's natural size,
                // while the adorner itself takes the owner's rendered size.
                m_element.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
                return owner.RenderSize;
            }

            protected override Size ArrangeOverride(Size finalSize)
            {
                // Without a positioner, the overlay sits at the owner's top-left corner at its
                // natural size; a positioner receives this rectangle and returns the one actually
                // used.
                var rect = new Rect(m_element.DesiredSize);
                if (owner.OverlayPositioner != null)
                    rect = owner.OverlayPositioner(this, rect);
                m_element.Arrange(rect);
                return finalSize;
            }
        }
    }
}
