/*
 * Holds one shared set of colors, font families and an icon path for the option quote views, and
 * exposes them as bindable properties on a single object. Every value lives in a static field, so
 * every reader sees the same current value. The private constructor and the static Instance
 * property make that one object the only source of change notifications. SetPropertyColor and
 * SetPropertyFont turn an enum member plus ARGB bytes, and for fonts a family name, into calls to
 * the matching property setters. Each setter stores the value and then raises PropertyChanged with
 * the property's name, so bound views pick up the change.
 */
using System;
using System.ComponentModel;
using System.Windows.Media;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Implements INotifyPropertyChanged so that bindings to Instance refresh whenever any setter
    /// or Set method writes a value.
    /// </summary>
    public class OptionQuoteStyle : INotifyPropertyChanged
    {
        /// <summary>
        /// The event belongs to the instance, but only one instance can exist, so every subscriber
        /// attaches through Instance and hears every change.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// All backing fields are static, so they outlive any binding and are shared process-wide.
        /// The initializers are the defaults in force until a setter or a Set method replaces them.
        /// </summary>
        private static Color gridBorderColor = Colors.Gray;

        private static Color aboveTheMoneyBackgroundColor = Colors.White;
        /// <summary>
        /// Color.FromArgb takes alpha, red, green and blue in that order. Alpha 255 means fully
        /// opaque, and every default built here uses it.
        /// </summary>
        private static Color belowTheMoneyBackgroundColor = Color.FromArgb(255, 167, 241, 250);

        private static Color invalidBidAskForegroundColor = Color.FromArgb(255, 150, 150, 150);

        private static Color optionBackgroundColor = Color.FromArgb(255, 229, 229, 229);

        private static Color repeatButtonPressedTopGradientColor = Colors.DarkOrange;
        private static Color repeatButtonPressedBottomGradientColor = Colors.Orange;

        private static Color repeatButtonHoverTopGradientColor = Colors.White;
        private static Color repeatButtonHoverBottomGradientColor = Colors.Orange;

        private static Color repeatButtonPressedBorderColor = Colors.Black;
        private static Color repeatButtonHoverBorderColor = Colors.Black;

        private static Color mainHeaderFontColor = Colors.Black;

        private static Color bidAskHeaderFontColor = Colors.Black;

        /// <summary>
        /// Has no initializer, so it stays null until RepeatButtonIconFilePath is assigned. Neither
        /// Set method writes it, so only the property setter can change it.
        /// </summary>
        private static string repeatButtonIconFilePath;

        private static Color bidAskHyperlinkHoverColor = Colors.DarkRed;

        /// <summary>
        /// The field carries an option prefix, but it is exposed as BelowTheMoneyFontColor, and
        /// change notifications use that property name rather than the field name.
        /// </summary>
        private static Color optionBelowTheMoneyFontColor = Colors.Black;

        private static Color optionAboveTheMoneyFontColor = Colors.Black;

        private static Color strikeFontColor = Colors.Black;

        private static Color quoteTitleFontColor = Colors.Black;

        private static Color cashQuoteItemBackground = Color.FromArgb(255, 244, 244, 244);

        private static Color quoteHeaderBackground = Color.FromArgb(255, 221, 221, 221);

        private static Color quoteBorderColor = Colors.Gray;
        private static Color quoteSelectedBorderColor = Colors.DarkOrange;
        private static Color quoteSpreadBorderColor = Colors.White;



        private static Color quoteSpreadBackground = Colors.Black;
        /// <summary>
        /// Only SetPropertyFont with QuoteSpreadFont or the QuoteSpreadFontColor setter can change
        /// this value, because SetPropertyColor has no case for it.
        /// </summary>
        private static Color quoteSpreadFontColor = Colors.White;


        /// <summary>
        /// Each font family here pairs with a font color field above. SetPropertyFont always
        /// replaces both members of a pair in one call.
        /// </summary>
        private static FontFamily mainHeaderFontFamily = new FontFamily("Microsoft Sans Serif");

        private static FontFamily bidAskHeaderFontFamily = new FontFamily("Microsoft Sans Serif");

        private static FontFamily optionBelowTheMoneyFontFamily = new FontFamily("Microsoft Sans Serif");

        private static FontFamily optionAboveTheMoneyFontFamily = new FontFamily("Microsoft Sans Serif");

        private static FontFamily strikeFontFamily = new FontFamily("Tahoma");

        private static FontFamily quoteTitleFontFamily = new FontFamily("Microsoft Sans Serif");

        private static FontFamily quoteSpreadFontFamily = new FontFamily("Microsoft Sans Serif");


        /// <summary>
        /// Private, so the Instance field below is the only object of this type. The body is empty
        /// because all state is static and already initialized.
        /// </summary>
        private OptionQuoteStyle()
        {

        }

        /// <summary>
        /// C# runs static field initializers in textual order, so every default above is already
        /// assigned when this object is created.
        /// </summary>
        private static OptionQuoteStyle instance = new OptionQuoteStyle();

        /// <summary>
        /// Returns the same object on every call, which lets all views share one notification
        /// source.
        /// </summary>
        public static OptionQuoteStyle Instance
        {
            get
            {
                return instance;
            }
        }

        /// <summary>
        /// Builds a Color from the four bytes and assigns it through the matching property, so the
        /// PropertyChanged event fires. Direct field writes would skip that event. For example, A=0
        /// with any R, G and B gives a fully transparent color. An enum member with no case falls
        /// through the switch without a default, and nothing changes.
        /// </summary>
        public void SetPropertyColor(OptionQuoteViewColorProperties property, byte A, byte R, byte G, byte B)
        {
            switch (property)
            {
                case OptionQuoteViewColorProperties.AboveTheMoneyBackgroundColor:
                    this.AboveTheMoneyBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.BelowTheMoneyBackgroundColor:
                    this.BelowTheMoneyBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.InvalidBidAskForegroundColor:
                    this.InvalidBidAskForegroundColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.OptionBackgroundColor:
                    this.OptionBackgroundColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.RepeatButtonPressedTopGradientColor:
                    this.RepeatButtonPressedTopGradientColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.RepeatButtonPressedBottomGradientColor:
                    this.RepeatButtonPressedBottomGradientColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.RepeatButtonHoverTopGradientColor:
                    this.RepeatButtonHoverTopGradientColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.RepeatButtonHoverBottomGradientColor:
                    this.RepeatButtonHoverBottomGradientColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.RepeatButtonPressedBorderColor:
                    this.RepeatButtonPressedBorderColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.RepeatButtonHoverBorderColor:
                    this.RepeatButtonHoverBorderColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.BidAskHyperlinkHoverColor:
                    this.BidAskHyperlinkHoverColor = Color.FromArgb(A, R, G, B);
                    break;

                // Each case writes one property. Adding a color means adding an enum member, a
                // static field, a property and a case here, or SetPropertyColor silently ignores
                // it.
                case OptionQuoteViewColorProperties.GridBorderColor:
                    this.GridBorderColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.CashQuoteItemBackground:
                    this.CashQuoteItemBackground = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.QuoteHeaderBackground:
                    this.QuoteHeaderBackground = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.QuoteBorderColor:
                    this.QuoteBorderColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.QuoteSelectedBorderColor:
                    this.QuoteSelectedBorderColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.QuoteSpreadBorderColor:
                    this.QuoteSpreadBorderColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewColorProperties.QuoteSpreadBackground:
                    this.QuoteSpreadBackground = Color.FromArgb(A, R, G, B);
                    break;
            }
        }

        /// <summary>
        /// Sets one font's family and color together. The family name is passed unchanged to the
        /// FontFamily constructor, and the bytes go to Color.FromArgb in alpha, red, green, blue
        /// order. An enum member with no case changes nothing.
        /// </summary>
        public void SetPropertyFont(OptionQuoteViewFontProperties property, String fontFamily, byte A, byte R, byte G, byte B)
        {
            switch (property)
            {
                case OptionQuoteViewFontProperties.BelowTheMoneyFont:
                    // The family is assigned before the color, so listeners receive two
                    // PropertyChanged events per call, family first. If constructing the
                    // FontFamily throws, the color line is never reached and neither value
                    // changes.
                    this.BelowTheMoneyFontFamily = new FontFamily(fontFamily);
                    this.BelowTheMoneyFontColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewFontProperties.AboveTheMoneyFont:
                    this.AboveTheMoneyFontFamily = new FontFamily(fontFamily);
                    this.AboveTheMoneyFontColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewFontProperties.StrikeFont:
                    this.StrikeFontFamily = new FontFamily(fontFamily);
                    this.StrikeFontColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewFontProperties.MainHeaderFont:
                    this.MainHeaderFontFamily = new FontFamily(fontFamily);
                    this.MainHeaderFontColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewFontProperties.BidAskHeaderFont:
                    this.BidAskHeaderFontFamily = new FontFamily(fontFamily);
                    this.BidAskHeaderFontColor = Color.FromArgb(A, R, G, B);
                    break;

                case OptionQuoteViewFontProperties.QuoteTitleFont:
                    this.QuoteTitleFontFamily = new FontFamily(fontFamily);
                    this.QuoteTitleFontColor = Color.FromArgb(A, R, G, B);
                    break;

                // QuoteSpreadFont is the only Set method path that changes QuoteSpreadFontColor.
                case OptionQuoteViewFontProperties.QuoteSpreadFont:
                    this.QuoteSpreadFontFamily = new FontFamily(fontFamily);
                    this.QuoteSpreadFontColor = Color.FromArgb(A, R, G, B);
                    break;
            }
        }

        /// <summary>
        /// Each setter follows the same pattern: store the value in the static field, then notify
        /// with the property's exact name. No comparison or validation is done, so assigning an
        /// equal value still raises the event.
        /// </summary>
        public Color GridBorderColor
        {
            get
            {
                return gridBorderColor;
            }
            set
            {
                gridBorderColor = value;
                OnPropertyChanged("GridBorderColor");
            }
        }

        public Color AboveTheMoneyBackgroundColor
        {
            get
            {
                return aboveTheMoneyBackgroundColor;
            }
            set
            {
                aboveTheMoneyBackgroundColor = value;
                OnPropertyChanged("AboveTheMoneyBackgroundColor");
            }
        }

        public Color BelowTheMoneyBackgroundColor
        {
            get
            {
                return belowTheMoneyBackgroundColor;
            }
            set
            {
                belowTheMoneyBackgroundColor = value;
                OnPropertyChanged("BelowTheMoneyBackgroundColor");
            }
        }

        public Color InvalidBidAskForegroundColor
        {
            get
            {
                return invalidBidAskForegroundColor;
            }
            set
            {
                invalidBidAskForegroundColor = value;
                OnPropertyChanged("InvalidBidAskForegroundColor");
            }
        }

        public Color OptionBackgroundColor
        {
            get
            {
                return optionBackgroundColor;
            }
            set
            {
                optionBackgroundColor = value;
                OnPropertyChanged("OptionBackgroundColor");
            }
        }


        /// <summary>
        /// Stored as given, null included, and reached through the class name because the field is
        /// static.
        /// </summary>
        public string RepeatButtonIconFilePath
        {
            get
            {
                return OptionQuoteStyle.repeatButtonIconFilePath;
            }
            set
            {
                OptionQuoteStyle.repeatButtonIconFilePath = value;
                OnPropertyChanged("RepeatButtonIconFilePath");
            }
        }

        public Color RepeatButtonPressedTopGradientColor
        {
            get
            {
                return repeatButtonPressedTopGradientColor;
            }
            set
            {
                repeatButtonPressedTopGradientColor = value;
                OnPropertyChanged("RepeatButtonPressedTopGradientColor");
            }
        }

        public Color RepeatButtonPressedBottomGradientColor
        {
            get
            {
                return repeatButtonPressedBottomGradientColor;
            }
            set
            {
                repeatButtonPressedBottomGradientColor = value;
                OnPropertyChanged("RepeatButtonPressedBottomGradientColor");
            }
        }

        public Color RepeatButtonHoverTopGradientColor
        {
            get
            {
                return repeatButtonHoverTopGradientColor;
            }
            set
            {
                repeatButtonHoverTopGradientColor = value;
                OnPropertyChanged("RepeatButtonHoverTopGradientColor");
            }
        }

        public Color RepeatButtonHoverBottomGradientColor
        {
            get
            {
                return repeatButtonHoverBottomGradientColor;
            }
            set
            {
                repeatButtonHoverBottomGradientColor = value;
                OnPropertyChanged("RepeatButtonHoverBottomGradientColor");
            }
        }

        public Color RepeatButtonPressedBorderColor
        {
            get
            {
                return repeatButtonPressedBorderColor;
            }
            set
            {
                repeatButtonPressedBorderColor = value;
                OnPropertyChanged("RepeatButtonPressedBorderColor");
            }
        }

        public Color RepeatButtonHoverBorderColor
        {
            get
            {
                return repeatButtonHoverBorderColor;
            }
            set
            {
                repeatButtonHoverBorderColor = value;
                OnPropertyChanged("RepeatButtonHoverBorderColor");
            }
        }

        public Color BidAskHyperlinkHoverColor
        {
            get
            {
                return bidAskHyperlinkHoverColor;
            }
            set
            {
                bidAskHyperlinkHoverColor = value;
                OnPropertyChanged("BidAskHyperlinkHoverColor");
            }
        }



        /// <summary>
        /// The notification name must match the property name, BelowTheMoneyFontColor, and not the
        /// backing field optionBelowTheMoneyFontColor, or bound views will not refresh.
        /// </summary>
        public Color BelowTheMoneyFontColor
        {
            get
            {
                return optionBelowTheMoneyFontColor;
            }
            set
            {
                optionBelowTheMoneyFontColor = value;
                OnPropertyChanged("BelowTheMoneyFontColor");
            }
        }

        public Color CashQuoteItemBackground
        {
            get
            {
                return cashQuoteItemBackground;
            }
            set
            {
                cashQuoteItemBackground = value;
                OnPropertyChanged("CashQuoteItemBackground");
            }
        }

        public Color QuoteHeaderBackground
        {
            get
            {
                return quoteHeaderBackground;
            }
            set
            {
                quoteHeaderBackground = value;
                OnPropertyChanged("QuoteHeaderBackground");
            }
        }

        public Color QuoteBorderColor
        {
            get
            {
                return quoteBorderColor;
            }
            set
            {
                quoteBorderColor = value;
                OnPropertyChanged("QuoteBorderColor");
            }
        }

        public Color QuoteSelectedBorderColor
        {
            get
            {
                return quoteSelectedBorderColor;
            }
            set
            {
                quoteSelectedBorderColor = value;
                OnPropertyChanged("QuoteSelectedBorderColor");
            }
        }

        public Color QuoteSpreadBorderColor
        {
            get
            {
                return quoteSpreadBorderColor;
            }
            set
            {
                quoteSpreadBorderColor = value;
                OnPropertyChanged("QuoteSpreadBorderColor");
            }
        }

        public Color QuoteSpreadBackground
        {
            get
            {
                return quoteSpreadBackground;
            }
            set
            {
                quoteSpreadBackground = value;
                OnPropertyChanged("QuoteSpreadBackground");
            }
        }

        /// <summary>
        /// Besides its own setter, QuoteSpreadFontColor is written through SetPropertyFont with
        /// QuoteSpreadFont, together with QuoteSpreadFontFamily.
        /// </summary>
        public Color QuoteSpreadFontColor
        {
            get
            {
                return quoteSpreadFontColor;
            }
            set
            {
                quoteSpreadFontColor = value;
                OnPropertyChanged("QuoteSpreadFontColor");
            }
        }

        /// <summary>
        /// FontFamily properties store whatever object they are given, null included.
        /// SetPropertyFont always passes a newly constructed one.
        /// </summary>
        public FontFamily BelowTheMoneyFontFamily
        {
            get
            {
                return optionBelowTheMoneyFontFamily;
            }
            set
            {
                optionBelowTheMoneyFontFamily = value;
                OnPropertyChanged("BelowTheMoneyFontFamily");
            }
        }

        public Color AboveTheMoneyFontColor
        {
            get
            {
                return optionAboveTheMoneyFontColor;
            }
            set
            {
                optionAboveTheMoneyFontColor = value;
                OnPropertyChanged("AboveTheMoneyFontColor");
            }
        }

        public FontFamily AboveTheMoneyFontFamily
        {
            get
            {
                return optionAboveTheMoneyFontFamily;
            }
            set
            {
                optionAboveTheMoneyFontFamily = value;
                OnPropertyChanged("AboveTheMoneyFontFamily");
            }
        }

        /// <summary>
        /// Header, bid/ask header, strike and quote title fonts each pair a color property with a
        /// FontFamily property. SetPropertyFont updates the color of each pair after its family.
        /// </summary>
        public Color MainHeaderFontColor
        {
            get
            {
                return mainHeaderFontColor;
            }

            set
            {
                mainHeaderFontColor = value;
                OnPropertyChanged("MainHeaderFontColor");
            }
        }

        public FontFamily MainHeaderFontFamily
        {
            get
            {
                return mainHeaderFontFamily;
            }

            set
            {
                mainHeaderFontFamily = value;
                OnPropertyChanged("MainHeaderFontFamily");
            }
        }

        public Color BidAskHeaderFontColor
        {
            get
            {
                return bidAskHeaderFontColor;
            }

            set
            {
                bidAskHeaderFontColor = value;
                OnPropertyChanged("BidAskHeaderFontColor");
            }
        }

        public FontFamily BidAskHeaderFontFamily
        {
            get
            {
                return bidAskHeaderFontFamily;
            }
            set
            {
                bidAskHeaderFontFamily = value;
                OnPropertyChanged("BidAskHeaderFontFamily");
            }
        }

        public Color StrikeFontColor
        {
            get
            {
                return strikeFontColor;
            }

            set
            {
                strikeFontColor = value;
                OnPropertyChanged("StrikeFontColor");
            }
        }

        /// <summary>
        /// The strike font defaults to Tahoma, while the other font families default to Microsoft
        /// Sans Serif.
        /// </summary>
        public FontFamily StrikeFontFamily
        {
            get
            {
                return strikeFontFamily;
            }

            set
            {
                strikeFontFamily = value;
                OnPropertyChanged("StrikeFontFamily");
            }
        }

        public Color QuoteTitleFontColor
        {
            get
            {
                return quoteTitleFontColor;
            }

            set
            {
                quoteTitleFontColor = value;
                OnPropertyChanged("QuoteTitleFontColor");
            }
        }

        public FontFamily QuoteTitleFontFamily
        {
            get
            {
                return quoteTitleFontFamily;
            }

            set
            {
                quoteTitleFontFamily = value;
                OnPropertyChanged("QuoteTitleFontFamily");
            }
        }

        public FontFamily QuoteSpreadFontFamily
        {
            get
            {
                return quoteSpreadFontFamily;
            }

            set
            {
                quoteSpreadFontFamily = value;
                OnPropertyChanged("QuoteSpreadFontFamily");
            }
        }
        /// <summary>
        /// Shared by every setter to raise PropertyChanged with the singleton as the sender.
        /// </summary>
        void OnPropertyChanged(string name)
        {
            // The event is null while nothing is subscribed, so this check skips raising it in
            // that case.
            if(PropertyChanged != null)
            {
                // The name string is what bindings match on. A misspelled name here leaves bound
                // views showing the old value even though the field has changed.
                PropertyChanged(this, new PropertyChangedEventArgs(name));
            }
        }
    }
}
