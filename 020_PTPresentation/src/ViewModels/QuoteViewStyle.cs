/*
 * Holds the quote view's background colors and the family and color of its three fonts as one
 * shared, bindable style reached through Instance. Values live in static fields, so they are
 * shared across the process, and each setter raises PropertyChanged with its property name.
 * SetPropertyColor sets background and glow colors from an enum member and ARGB bytes, and
 * SetPropertyFont sets a font's family and color in one call.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Media;

namespace PTPresentation.ViewModels
{
    public class QuoteViewStyle : INotifyPropertyChanged
    {
        #region private instance variables

        /// <summary>
        /// Static defaults used until a setter runs: an AliceBlue view, a LightGray instrument
        /// finder, a White instrument background, Black text in all three fonts and a Yellow
        /// overlay glow.
        /// </summary>
        private static Color quoteViewBackgroundColor = Colors.AliceBlue;
        private static Color instrumentFinderBackgroundColor = Colors.LightGray;
        /// <summary>
        /// Read once when the type initializes, so a later change to the system control color does
        /// not reach this default.
        /// </summary>
        private static Color expanderBackgroundColor = SystemColors.ControlBrush.Color;
        private static Color instrumentBackgroundColor = Colors.White;
        private static Color instrumentLabelFontColor = Colors.Black;
        private static Color instrumentItemFontColor = Colors.Black;
        private static Color overlayTextFontColor = Colors.Black;
        private static Color overlayGlowColor = Colors.Yellow;

        /// <summary>
        /// Each font has its own FontFamily object, all Tahoma by default, so replacing one leaves
        /// the others alone.
        /// </summary>
        private static FontFamily instrumentLabelFontFamily = new FontFamily("Tahoma");
        private static FontFamily instrumentItemFontFamily = new FontFamily("Tahoma");
        private static FontFamily overlayTextFontFamily = new FontFamily("Tahoma");

        /// <summary>
        /// The single instance; its constructor is private, and the static initializers above run
        /// before it is built.
        /// </summary>
        private static QuoteViewStyle instance = new QuoteViewStyle();

        #endregion

        #region public properties

        /// <summary>
        /// An instance event on the single object, so one subscription hears every style change.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        private QuoteViewStyle()
        {
        }

        public static QuoteViewStyle Instance
        {
            get
            {
                return instance;
            }
        }

        /// <summary>
        /// Builds the color with Color.FromArgb and assigns it through the property, so
        /// PropertyChanged fires; for example (QuoteViewBackgroundColor, 255, 255, 255, 255) makes
        /// the background opaque white. Members that reach the default case are ignored.
        /// </summary>
        public void SetPropertyColor(QuoteViewColorProperties property, byte A, byte R, byte G, byte B)
        {
            switch (property)
            {
                case QuoteViewColorProperties.QuoteViewBackgroundColor:
                    this.QuoteViewBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteViewColorProperties.InstrumentFinderBackgroundColor:
                    this.InstrumentFinderBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteViewColorProperties.ExpanderBackgroundColor:
                    this.ExpanderBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteViewColorProperties.InstrumentBackgroundColor:
                    this.InstrumentBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteViewColorProperties.OverlayGlowColor:
                    this.OverlayGlowColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteViewColorProperties.OverlayTextColor:
                    break;
                default:
                    break;
            }
        }


        /// <summary>
        /// Sets a font's family from its name and its color from ARGB bytes, raising
        /// PropertyChanged twice, family first. For example, (InstrumentLabelFont, "Arial", 255, 0,
        /// 0, 0) makes instrument labels Arial in opaque black. A new FontFamily is created on
        /// every call, even for an unchanged name, and members that reach the default case are
        /// ignored.
        /// </summary>
        public void SetPropertyFont(QuoteViewFontProperties property, string fontFamily, byte A, byte R, byte G, byte B)
        {
            switch (property)
            {
                case QuoteViewFontProperties.InstrumentLabelFont:
                    this.InstrumentLabelFontFamily = new FontFamily(fontFamily);
                    this.InstrumentLabelFontColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteViewFontProperties.InstrumentItemFont:
                    this.InstrumentItemFontFamily = new FontFamily(fontFamily);
                    this.InstrumentItemFontColor = Color.FromArgb(A, R, G, B);
                    break;
                case QuoteViewFontProperties.OverlayTextFont:
                    this.OverlayTextFontFamily = new FontFamily(fontFamily);
                    this.OverlayTextFontColor = Color.FromArgb(A, R, G, B);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Like every setter here, stores the value and notifies even when it equals the current
        /// value.
        /// </summary>
        public Color QuoteViewBackgroundColor
        {
            get
            {
                return quoteViewBackgroundColor;
            }

            set
            {
                quoteViewBackgroundColor = value;
                OnPropertyChanged("QuoteViewBackgroundColor");
            }
        }

        public Color InstrumentFinderBackgroundColor
        {
            get
            {
                return instrumentFinderBackgroundColor;
            }

            set
            {
                instrumentFinderBackgroundColor = value;
                OnPropertyChanged("InstrumentFinderBackgroundColor");
            }
        }

        public Color ExpanderBackgroundColor
        {
            get
            {
                return expanderBackgroundColor;
            }

            set
            {
                expanderBackgroundColor = value;
                OnPropertyChanged("ExpanderBackgroundColor");
            }
        }

        public Color InstrumentBackgroundColor
        {
            get
            {
                return instrumentBackgroundColor;
            }

            set
            {
                instrumentBackgroundColor = value;
                OnPropertyChanged("InstrumentBackgroundColor");
            }
        }

        /// <summary>
        /// Font colors have public setters too, so they can change apart from their family, whereas
        /// SetPropertyFont always sets both.
        /// </summary>
        public Color InstrumentLabelFontColor
        {
            get
            {
                return instrumentLabelFontColor;
            }

            set
            {
                instrumentLabelFontColor = value;
                OnPropertyChanged("InstrumentLabelFontColor");
            }
        }

        public Color InstrumentItemFontColor
        {
            get
            {
                return instrumentItemFontColor;
            }

            set
            {
                instrumentItemFontColor = value;
                OnPropertyChanged("InstrumentItemFontColor");
            }
        }

        public Color OverlayTextFontColor
        {
            get
            {
                return overlayTextFontColor;
            }

            set
            {
                overlayTextFontColor = value;
                OnPropertyChanged("OverlayTextFontColor");
            }
        }

        /// <summary>
        /// Defaults to Yellow and is set through the OverlayGlowColor member of SetPropertyColor.
        /// </summary>
        public Color OverlayGlowColor
        {
            get
            {
                return overlayGlowColor;
            }

            set
            {
                overlayGlowColor = value;
                OnPropertyChanged("OverlayGlowColor");
            }
        }

        /// <summary>
        /// Holds a reference to the FontFamily it is given, so readers share that object.
        /// </summary>
        public FontFamily InstrumentLabelFontFamily
        {
            get
            {
                return instrumentLabelFontFamily;
            }

            set
            {
                instrumentLabelFontFamily = value;
                OnPropertyChanged("InstrumentLabelFontFamily");
            }
        }

        public FontFamily InstrumentItemFontFamily
        {
            get
            {
                return instrumentItemFontFamily;
            }

            set
            {
                instrumentItemFontFamily = value;
                OnPropertyChanged("InstrumentItemFontFamily");
            }
        }

        public FontFamily OverlayTextFontFamily
        {
            get
            {
                return overlayTextFontFamily;
            }

            set
            {
                overlayTextFontFamily = value;
                OnPropertyChanged("OverlayTextFontFamily");
            }
        }

        /// <summary>
        /// Copies the handler to a local before the null check, so a concurrent unsubscribe cannot
        /// null it between the check and the call.
        /// </summary>
        private void OnPropertyChanged(string name)
        {
            var propertyChanged = PropertyChanged;
            if (propertyChanged != null)
            {
                propertyChanged(this, new PropertyChangedEventArgs(name));
            }
        }
        #endregion
    }

}
