/*
 * Holds the look of quote buttons for WPF views to bind to: colours, gradients, fonts, flash mode
 * and flash duration. All values live in static fields and are reached through the one shared
 * Instance, so every bound view sees the same settings. The Set methods take raw channel bytes, a
 * font name or a millisecond count and build the WPF value from it. They then assign it through
 * the matching property, whose setter stores the value and raises PropertyChanged with that
 * property's name so bound views refresh. Fields without an initializer keep their type's default
 * value until a settings call assigns them.
 */
using System.Windows;
using System.Windows.Media;
using System;
using System.ComponentModel;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Quote Button View Model specified in Settings &gt; Quote Buttons.
    /// </summary>
    public class QuoteButtonStyle : INotifyPropertyChanged
    {
        /// <summary>
        /// WPF View update Event.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Pay and Receive text colours are held as brushes, not plain colours, and start dark red
        /// and dark green.
        /// </summary>
        private static SolidColorBrush buttonPayMainTextColor = new SolidColorBrush(Colors.DarkRed);
        private static SolidColorBrush buttonReceiveMainTextColor= new SolidColorBrush(Colors.DarkGreen);

        /// <summary>
        /// These fields have no initializer and stay at default(Color) until SetPropertyColor or
        /// the property setters assign them.
        /// </summary>
        private static Color buttonTopGradientColor;
        private static Color buttonBottomGradientColor;

        /// <summary>
        /// Starts at Background, which the enum also names BackgroundOnly because both share one
        /// value.
        /// </summary>
        private static FlashModes flashMode = FlashModes.Background;
        private static Color buttonFlashPriceUpColor ;
        private static Color buttonFlashPriceDownColor ;

        private static Color buttonHeaderFontColor = Colors.Black;
        /// <summary>
        /// Font families are built from a family name given as a string, with one default for the
        /// header and another for the button body.
        /// </summary>
        private static FontFamily buttonHeaderFontFamily = new FontFamily("Microsoft Sans Serif");

        private static Color buttonFontColor = Colors.Black;
        private static FontFamily buttonFontFamily = new FontFamily("Tahoma");

        private static Color buttonRfsTopBackgroundColor;
        private static Color buttonRfsBottomBackgroundColor;

        /// <summary>
        /// The show-ticket, double-click and click states default to a white top over a coloured
        /// bottom, each given as an opaque ARGB value.
        /// </summary>
        private static Color buttonShowTicketTopBackgroundColor = Colors.White;
        private static Color buttonShowTicketBottomBackgroundColor = Color.FromArgb(255, 187, 255, 187);

        private static Color buttonDblClickTopBackgroundColor = Colors.White;
        private static Color buttonDblClickBottomBackgroundColor = Color.FromArgb(255, 255, 221, 136);

        private static Color buttonClickTopBackgroundColor = Colors.White;
        private static Color buttonClickBottomBackgroundColor = Color.FromArgb(255, 255, 85, 85);

        /// <summary>
        /// Stays at default(Duration) until SetFlashDuration runs.
        /// </summary>
        private static Duration buttonFlashDuration;

        /// <summary>
        /// Created eagerly when the type is first used, and the private constructor blocks creation
        /// outside this class.
        /// </summary>
        private static QuoteButtonStyle instance = new QuoteButtonStyle();
        private QuoteButtonStyle()
        {

        }

        public static QuoteButtonStyle Instance
        {
            get { return instance; }
        }



        /// <summary>
        /// Maps a settings key to one property and sets it from raw alpha, red, green and blue
        /// bytes. For example, (QuoteButtonFlashPriceUpColor, 255, 0, 128, 0) stores an opaque
        /// green and raises QuoteButtonFlashPriceUpColor. Keys without a case are ignored.
        /// </summary>
        public void SetPropertyColor(QuoteButtonColorProperties property, byte A, byte R, byte G, byte B)
        {
            switch (property)
            {
                case QuoteButtonColorProperties.QuoteButtonPayMainTextColor:
                    // Text colours are wrapped in a new brush, while the other keys are stored as
                    // plain colours.
                    QuoteButtonPayMainTextColor = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                    break;
                case QuoteButtonColorProperties.QuoteButtonReceiveMainTextColor:
                    QuoteButtonReceiveMainTextColor = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                    break;
                case QuoteButtonColorProperties.QuoteButtonBottomBackgroundColor:
                    QuoteButtonBottomBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteButtonColorProperties.QuoteButtonFlashPriceDownColor:
                    QuoteButtonFlashPriceDownColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteButtonColorProperties.QuoteButtonFlashPriceUpColor:
                    QuoteButtonFlashPriceUpColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteButtonColorProperties.QuoteButtonRfsBottomBackgroundColor:
                    QuoteButtonRfsBottomBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteButtonColorProperties.QuoteButtonRfsTopBackgroundColor:
                    QuoteButtonRfsTopBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteButtonColorProperties.QuoteButtonTopBackgroundColor:
                    QuoteButtonTopBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteButtonColorProperties.QuoteButtonShowTicketTopBackgroundColor:
                    QuoteButtonShowTicketTopBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteButtonColorProperties.QuoteButtonShowTicketBottomBackgroundColor:
                    QuoteButtonShowTicketBottomBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteButtonColorProperties.QuoteButtonDblClickTopBackgroundColor:
                    QuoteButtonDblClickTopBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteButtonColorProperties.QuoteButtonDblClickBottomBackgroundColor:
                    QuoteButtonDblClickBottomBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteButtonColorProperties.QuoteButtonClickTopBackgroundColor:
                    QuoteButtonClickTopBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteButtonColorProperties.QuoteButtonClickBottomBackgroundColor:
                    QuoteButtonClickBottomBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
            }
        }

        /// <summary>
        /// Sets the family and colour together for either the header font or the body font, so one
        /// call raises two change notifications. The family name goes to the FontFamily constructor
        /// exactly as given.
        /// </summary>
        public void SetPropertyFont(QuoteButtonFontProperties property, string fontFamily, byte A, byte R, byte G, byte B)
        {
            switch (property)
            {
                case QuoteButtonFontProperties.QuoteButtonHeaderFont:
                    QuoteButtonHeaderFontFamily = new FontFamily(fontFamily);
                    QuoteButtonHeaderFontColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteButtonFontProperties.QuoteButtonFont:
                    QuoteButtonFontFamily = new FontFamily(fontFamily);
                    QuoteButtonFontColor = Color.FromArgb(A, R, G, B);
                    break;
            }
        }

        public void SetFlashDuration(uint duration)
        {
            // Converts milliseconds to ticks: 250 ms times TicksPerMillisecond (10000) gives
            // 2500000 ticks, a quarter of a second. The uint is widened to long before the
            // multiplication, so large inputs do not wrap.
            TimeSpan durationTimeSpan = new TimeSpan((duration * TimeSpan.TicksPerMillisecond));
            buttonFlashDuration = new Duration(durationTimeSpan);
            // The field is already written just above; going through the property is what raises
            // the change notification.
            QuoteButtonFlashDuration = buttonFlashDuration;
        }

        /// <summary>
        /// Only three distinct values exist: BackgroundOnly and BackgroundAndForeground are aliases
        /// of Background and Foreground, so no comparison or switch can tell an alias from its
        /// partner.
        /// </summary>
        public enum FlashModes { Off, Background, Foreground, BackgroundOnly = Background, BackgroundAndForeground = Foreground }

        /// <summary>
        /// Every property below follows one pattern: the getter returns the shared static field,
        /// and the setter writes it and raises PropertyChanged with the property's own name, so
        /// only bindings to that name refresh.
        /// </summary>
        public Color QuoteButtonTopBackgroundColor
        {
            get { return buttonTopGradientColor; }
            set
            {
                buttonTopGradientColor = value; 
                OnPropertyChanged("QuoteButtonTopBackgroundColor");
            }
        }

        public Color QuoteButtonBottomBackgroundColor
        {
            get { return buttonBottomGradientColor; }
            set
            {
                buttonBottomGradientColor = value; 
                OnPropertyChanged("QuoteButtonBottomBackgroundColor");
            }
        }

        public Color QuoteButtonRfsTopBackgroundColor
        {
            get { return buttonRfsBottomBackgroundColor; }
            set
            {
                buttonRfsBottomBackgroundColor = value; 
                OnPropertyChanged("QuoteButtonRfsTopBackgroundColor");
            }
        }

        public Color QuoteButtonRfsBottomBackgroundColor
        {
            get { return buttonRfsTopBackgroundColor; }
            set
            {
                buttonRfsTopBackgroundColor = value; 
                OnPropertyChanged("QuoteButtonRfsBottomBackgroundColor");
            }
        }

        public Color QuoteButtonShowTicketTopBackgroundColor
        {
            get { return buttonShowTicketTopBackgroundColor; }
            set
            {
                buttonShowTicketTopBackgroundColor = value; 
                OnPropertyChanged("QuoteButtonShowTicketTopBackgroundColor");
            }
        }

        public Color QuoteButtonShowTicketBottomBackgroundColor
        {
            get { return buttonShowTicketBottomBackgroundColor; }
            set
            {
                buttonShowTicketBottomBackgroundColor = value; 
                OnPropertyChanged("QuoteButtonShowTicketBottomBackgroundColor");
            }
        }

        public Color QuoteButtonDblClickTopBackgroundColor
        {
            get { return buttonDblClickTopBackgroundColor; }
            set
            {
                buttonDblClickTopBackgroundColor = value; 
                OnPropertyChanged("QuoteButtonDblClickTopBackgroundColor");
            }
        }

        public Color QuoteButtonDblClickBottomBackgroundColor
        {
            get { return buttonDblClickBottomBackgroundColor; }
            set
            {
                buttonDblClickBottomBackgroundColor = value; 
                OnPropertyChanged("QuoteButtonDblClickBottomBackgroundColor");
            }
        }

        public Color QuoteButtonClickTopBackgroundColor
        {
            get { return buttonClickTopBackgroundColor; }
            set
            {
                buttonClickTopBackgroundColor = value; 
                OnPropertyChanged("QuoteButtonClickTopBackgroundColor");
            }
        }

        public Color QuoteButtonClickBottomBackgroundColor
        {
            get { return buttonClickBottomBackgroundColor; }
            set
            {
                buttonClickBottomBackgroundColor = value; 
                OnPropertyChanged("QuoteButtonClickBottomBackgroundColor");
            }
        }

        public SolidColorBrush QuoteButtonPayMainTextColor
        {
            get { return buttonPayMainTextColor; }
            set
            {
                buttonPayMainTextColor = value; 
                OnPropertyChanged("QuoteButtonPayMainTextColor");
            }
        }

        public SolidColorBrush QuoteButtonReceiveMainTextColor
        {
            get { return buttonReceiveMainTextColor; }
            set
            {
                buttonReceiveMainTextColor = value; 
                OnPropertyChanged("QuoteButtonReceiveMainTextColor");
            }
        }

        public Color QuoteButtonFlashPriceUpColor
        {
            get { return buttonFlashPriceUpColor; }
            set
            {
                buttonFlashPriceUpColor = value; 
                OnPropertyChanged("QuoteButtonFlashPriceUpColor");
            }
        }

        public Color QuoteButtonFlashPriceDownColor
        {
            get { return buttonFlashPriceDownColor; }
            set
            {
                buttonFlashPriceDownColor = value; 
                OnPropertyChanged("QuoteButtonFlashPriceDownColor");
            }
        }

        public Color QuoteButtonHeaderFontColor
        {
            get { return buttonHeaderFontColor; }
            set
            {
                buttonHeaderFontColor = value; 
                OnPropertyChanged("QuoteButtonHeaderFontColor");
            }
        }

        public FontFamily QuoteButtonHeaderFontFamily
        {
            get { return buttonHeaderFontFamily; }
            set
            {
                buttonHeaderFontFamily = value; 
                OnPropertyChanged("QuoteButtonHeaderFontFamily");
            }
        }

        public Color QuoteButtonFontColor
        {
            get { return buttonFontColor; }
            set
            {
                buttonFontColor = value; 
                OnPropertyChanged("QuoteButtonFontColor");
            }
        }

        public FontFamily QuoteButtonFontFamily
        {
            get { return buttonFontFamily; }
            set
            {
                buttonFontFamily = value; 
                OnPropertyChanged("QuoteButtonFontFamily");
            }
        }

        /// <summary>
        /// Set either through SetFlashDuration with a millisecond count or directly with any
        /// Duration.
        /// </summary>
        public Duration QuoteButtonFlashDuration
        {
            get { return buttonFlashDuration; }
            set
            {
                buttonFlashDuration = value; 
                OnPropertyChanged("QuoteButtonFlashDuration");
            }
        }

        /// <summary>
        /// Within this class no Set method touches the flash mode; it changes only through this
        /// setter.
        /// </summary>
        public FlashModes FlashMode
        {
            get { return flashMode; }
            set
            {
                flashMode = value; 
                OnPropertyChanged("FlashMode");
            }
        }

        private void OnPropertyChanged(string name)
        {
            // Copied to a local before the null check, so a handler removed on another thread
            // between the check and the call cannot cause a null dereference.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }
    }
}
