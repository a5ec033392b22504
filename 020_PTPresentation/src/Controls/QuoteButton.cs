/*
 * Price button that stays subscribed to the PropertyChanged event of whatever view model is its
 * data context. It passes each change to subclasses through OnPropertyChanged and each context
 * swap through OnDataContextChanged. Subclasses call RaiseAnimationEvent when a price moves, and
 * the bubbling Animation event lets triggers start an animation.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace PTPresentation.Controls
{
    /// <summary>
    /// Price button of the quote tiles, option map and depth rows: a title, a clicked state, and the view model's
    /// property changes passed to subclasses; a price change raises Animation for the button's triggers.
    /// </summary>
    public class QuoteButton : Button
    {
        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register("Title", typeof(string), typeof(QuoteButton));

        public static readonly DependencyProperty IsClickedProperty = DependencyProperty.Register("IsClicked", typeof(bool), typeof(QuoteButton), new PropertyMetadata(false));

        public static readonly RoutedEvent AnimationEvent = EventManager.RegisterRoutedEvent("Animation", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(QuoteButton));

        /// <summary>
        /// Last data context seen, kept so its PropertyChanged handler can be removed when the
        /// context changes; without it the old view model would keep calling this button.
        /// </summary>
        protected object dataContext;

        public QuoteButton()
        {
            // Added to the button's own resources so its template can find the converter under
            // this key.
            Resources.Add("booleanToVisibilityConverter", new BooleanToVisibilityConverter());
            DataContextChanged += (sender, e) =>
            {
                if (dataContext is INotifyPropertyChanged oldModel)
                    oldModel.PropertyChanged -= OnPropertyChanged;
                dataContext = e.NewValue;
                if (dataContext is INotifyPropertyChanged newModel)
                    newModel.PropertyChanged += OnPropertyChanged;
                // Runs after the new model is hooked up, so a subclass reading the context here
                // already receives that model's later changes.
                OnDataContextChanged(e);
            };
        }

        public string Title
        {
            get { return (string)GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }

        public bool IsClicked
        {
            get { return (bool)GetValue(IsClickedProperty); }
            set { SetValue(IsClickedProperty, value); }
        }

        public event RoutedEventHandler Animation
        {
            add { AddHandler(AnimationEvent, value); }
            remove { RemoveHandler(AnimationEvent, value); }
        }

        protected virtual void OnDataContextChanged(DependencyPropertyChangedEventArgs e) { }

        protected virtual void OnPropertyChanged(object sender, PropertyChangedEventArgs e) { }

        /// <summary>
        /// The price is passed as the routed args' source argument, and the event bubbles from this
        /// button up through its ancestors.
        /// </summary>
        protected void RaiseAnimationEvent(object price)
        {
            RaiseEvent(new RoutedEventArgs(AnimationEvent, price));
        }
    }

    public class OptionOrderButton : QuoteButton { }
}
