/*
 * A quote button for one cell of an option map, exposing five string dependency properties (main
 * text, two extra lines, a left offset and a main text height) for its XAML to bind to. When
 * DataContext changes, the button caches it as an OptionMapCellViewModel; property change
 * notifications from that view model then reach OnPropertyChanged, and a change to MainQuote
 * raises the base class animation with the new bid.
 */
using System.Windows;
using System.Windows.Controls;
using PTPresentation.ViewModels;

namespace PTPresentation.Controls
{
    public partial class OptionMapCellButton : QuoteButton
    {
        /// <summary>
        /// Registered without metadata, so the default is null, and the getter's "as string"
        /// returns null until a value is set.
        /// </summary>
        public static DependencyProperty MainTextProperty = DependencyProperty.Register("MainText", typeof(string), typeof(OptionMapCellButton));

        public string MainText
        {
            get
            {
                return (this.GetValue(MainTextProperty) as string);
            }
            set
            {
                this.SetValue(MainTextProperty, value);
            }
        }

        public static DependencyProperty L1TextProperty = DependencyProperty.Register("L1Text", typeof(string), typeof(OptionMapCellButton));

        public string L1Text
        {
            get
            {
                return (this.GetValue(L1TextProperty) as string);
            }
            set
            {
                this.SetValue(L1TextProperty, value);
            }
        }

        public static DependencyProperty L2TextProperty = DependencyProperty.Register("L2Text", typeof(string), typeof(OptionMapCellButton));

        public string L2Text
        {
            get
            {
                return (this.GetValue(L2TextProperty) as string);
            }
            set
            {
                this.SetValue(L2TextProperty, value);
            }
        }

        public static DependencyProperty LeftOffsetTextProperty = DependencyProperty.Register("LeftOffsetText", typeof(string), typeof(OptionMapCellButton));

        public string LeftOffsetText
        {
            get
            {
                return (this.GetValue(LeftOffsetTextProperty) as string);
            }
            set
            {
                this.SetValue(LeftOffsetTextProperty, value);
            }
        }

        /// <summary>
        /// The height is stored as a string, not a number, like the other text properties.
        /// </summary>
        public static DependencyProperty MainTextHeightProperty = DependencyProperty.Register("MainTextHeight", typeof(string), typeof(OptionMapCellButton));

        public string MainTextHeight
        {
            get
            {
                return (this.GetValue(MainTextHeightProperty) as string);
            }
            set
            {
                this.SetValue(MainTextHeightProperty, value);
            }
        }

        private OptionMapCellViewModel viewModel;

        public OptionMapCellButton()
        {
            InitializeComponent();
        }

        protected override void OnDataContextChanged(DependencyPropertyChangedEventArgs e)
        {
            // A DataContext of any other type gives null here, and OnPropertyChanged then ignores
            // every change.
            viewModel = dataContext as OptionMapCellViewModel;
        }

        protected override void OnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (viewModel == null)
                return;

            // MainQuote is the only property handled; any other name falls through with no effect.
            switch (e.PropertyName)
            {
                case "MainQuote":
                    // A null MainQuote skips the animation; otherwise its Bid value is passed to
                    // RaiseAnimationEvent.
                    if (viewModel.MainQuote != null)
                        RaiseAnimationEvent(viewModel.MainQuote.Bid);
                    break;
            }
        }
    }
}
