/*
 * Holds one shared set of colours, font families and a header date format for a calendar view,
 * exposed as bindable properties that raise PropertyChanged whenever they are assigned. Every
 * value lives in a static field initialised with a default, and the single object reached through
 * Instance reads and writes those fields. Callers can assign a property directly. They can also go
 * through SetPropertyColor, which maps an enum value and four ARGB bytes onto one colour property,
 * or through SetPropertyFont, which builds a FontFamily from a name and sets it together with its
 * matching text colour. Each assignment goes through the property setter, so subscribers to
 * Instance.PropertyChanged are notified one property at a time.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Media;


namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Singleton view model whose whole state is static, so the values are process-wide. The event
    /// is an instance member, which is why bindings and listeners must attach to Instance to hear
    /// about changes. Because the constructor is private, the object created in the static
    /// initializer is the only instance the class itself creates.
    /// </summary>
    public class CalendarStyle : INotifyPropertyChanged
    {
        /// <summary>
        /// Raised once per property assignment with the exact property name. WPF bindings refresh
        /// only when this name matches the bound property's name, so a renamed property needs its
        /// string in OnPropertyChanged renamed too.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// A .NET custom date format: MMMM is the full month name in the formatting culture, the
        /// quoted part is a literal space, hyphen and space, and yyyy is the four-digit year. The
        /// month name appears first, then " - ", then the year. Only the HeaderDateFormat property
        /// can change it; neither SetProperty method touches it.
        /// </summary>
        private static String headerDateFormat = "MMMM' - 'yyyy";
        /// <summary>
        /// Color.FromArgb takes alpha first, then red, green and blue, each a byte from 0 to 255.
        /// An alpha of 255 is fully opaque. Most defaults below use it; the few with another alpha
        /// are noted where they appear.
        /// </summary>
        private static Color bodyBorderColor = Color.FromArgb(255, 156, 182, 197);
        private static Color bodyBackgroundColor = Colors.White;
        private static Color headerOuterBorderColor = Color.FromArgb(255, 19, 28, 36);
        private static Color headerTopInnerBorderColor = Color.FromArgb(255, 178, 204, 216);
        private static Color headerTopMiddleInnerBorderColor = Color.FromArgb(255, 135, 178, 195);
        private static Color headerBottomMiddleInnerBorderColor = Color.FromArgb(255, 117, 164, 183);
        private static Color headerBottomInnerBorderColor = Color.FromArgb(255, 150, 195, 206);
        /// <summary>
        /// Header background defaults come as a Top, TopMiddle, BottomMiddle, Bottom quartet,
        /// matching the four inner-border entries above. How the quartet is painted depends on
        /// whatever binds these properties, not on this class.
        /// </summary>
        private static Color headerTopBackgroundColor = Color.FromArgb(255, 131, 171, 192);
        private static Color headerTopMiddleBackgroundColor = Color.FromArgb(255, 63, 126, 157);
        private static Color headerBottomMiddleBackgroundColor = Color.FromArgb(255, 10, 82, 118);
        private static Color headerBottomBackgroundColor = Color.FromArgb(255, 77, 149, 169);
        /// <summary>
        /// This is a separate value from headerForegroundTextColor further down. The two are set
        /// through different routes: SetPropertyColor reaches this one, and SetPropertyFont reaches
        /// the foreground one.
        /// </summary>
        private static Color headerBackgroundTextColor = Colors.Black;
        /// <summary>
        /// Colors.Transparent has alpha 0, so this border draws nothing until a caller gives it a
        /// nonzero alpha.
        /// </summary>
        private static Color navigationButtonBorderColor = Colors.Transparent;
        /// <summary>
        /// The hover-state outer and inner borders each have four bands, Top to Bottom. The top
        /// outer and top inner defaults carry identical bytes (81, 111, 127) but stay independent,
        /// so changing one leaves the other alone.
        /// </summary>
        private static Color navigationButtonHoverTopOuterBorderColor = Color.FromArgb(255, 81, 111, 127);
        private static Color navigationButtonHoverTopMiddleOuterBorderColor = Color.FromArgb(255, 45, 87, 109);
        private static Color navigationButtonHoverBottomMiddleOuterBorderColor = Color.FromArgb(255, 14, 60, 85);
        private static Color navigationButtonHoverBottomOuterBorderColor = Color.FromArgb(255, 42, 84, 104);
        private static Color navigationButtonHoverTopInnerBorderColor = Color.FromArgb(255, 81, 111, 127);
        private static Color navigationButtonHoverTopMiddleInnerBorderColor = Color.FromArgb(255, 121, 165, 187);
        private static Color navigationButtonHoverBottomMiddleInnerBorderColor = Color.FromArgb(255, 84, 134, 159);
        private static Color navigationButtonHoverBottomInnerBorderColor = Color.FromArgb(255, 109, 154, 175);        
        /// <summary>
        /// The hover backgrounds also come in four bands. Only the first two default to opaque
        /// colours.
        /// </summary>
        private static Color navigationButtonHoverTopBackgroundColor = Color.FromArgb(255, 66, 196, 210);
        private static Color navigationButtonHoverTopMiddleBackgroundColor = Color.FromArgb(255, 72, 132, 162);
        /// <summary>
        /// Alpha 0 makes this band and the next one fully transparent, whatever their RGB. Both
        /// share the RGB of the TopMiddle band above, so raising only the alpha byte through
        /// SetPropertyColor would show that same hue.
        /// </summary>
        private static Color navigationButtonHoverBottomMiddleBackgroundColor = Color.FromArgb(0, 72, 132, 162);
        private static Color navigationButtonHoverBottomBackgroundColor = Color.FromArgb(0, 72, 132, 162);
        /// <summary>
        /// The pressed state has four outer-border bands but a single inner border, which defaults
        /// to transparent.
        /// </summary>
        private static Color navigationButtonPressedTopOuterBorderColor = Color.FromArgb(255, 40, 56, 66);
        private static Color navigationButtonPressedTopMiddleOuterBorderColor = Color.FromArgb(255, 26, 45, 58);
        private static Color navigationButtonPressedBottomMiddleOuterBorderColor = Color.FromArgb(255, 16, 36, 50);
        private static Color navigationButtonPressedBottomOuterBorderColor = Color.FromArgb(255, 27, 47, 59);
        private static Color navigationButtonPressedInnerBorderColor = Colors.Transparent;
        /// <summary>
        /// The pressed backgrounds are five entries rather than four. An extra Middle entry sits
        /// between TopMiddle and BottomMiddle, and it has its own enum case and property.
        /// </summary>
        private static Color navigationButtonPressedTopBackgroundColor = Color.FromArgb(255, 85, 110, 124);
        private static Color navigationButtonPressedTopMiddleBackgroundColor = Color.FromArgb(255, 88, 127, 150);
        private static Color navigationButtonPressedMiddleBackgroundColor = Color.FromArgb(255, 56, 114, 148);
        private static Color navigationButtonPressedBottomMiddleBackgroundColor = Color.FromArgb(255, 5, 69, 108);
        private static Color navigationButtonPressedBottomBackgroundColor = Color.FromArgb(255, 43, 101, 134);
        /// <summary>
        /// Icon colours come in foreground and background pairs for the normal, hover and pressed
        /// states. All three foregrounds default to white and all three backgrounds to transparent,
        /// so only the foreground is visible until a caller changes them.
        /// </summary>
        private static Color navigationButtonForegroundIconColor = Colors.White;
        private static Color navigationButtonBackgroundIconColor = Colors.Transparent;
        private static Color navigationButtonHoverForegroundIconColor = Colors.White;
        private static Color navigationButtonHoverBackgroundIconColor = Colors.Transparent;
        private static Color navigationButtonPressedForegroundIconColor = Colors.White;
        private static Color navigationButtonPressedBackgroundIconColor = Colors.Transparent;
        /// <summary>
        /// Days-of-week strip defaults. The background and outer border are both white, so by
        /// default the outer border shows no contrast against the background; only the light grey
        /// inner border (224, 224, 224) stands out.
        /// </summary>
        private static Color daysOfWeekBackgroundColor = Colors.White;
        private static Color daysOfWeekOuterBorderColor = Colors.White;
        private static Color daysOfWeekInnerBorderColor = Color.FromArgb(255, 224, 224, 224);
        /// <summary>
        /// Pressed day cells have one outer border, one inner border and four background bands, Top
        /// to Bottom.
        /// </summary>
        private static Color dayButtonPressedOuterBorderColor = Color.FromArgb(255, 44, 98, 139);
        private static Color dayButtonPressedInnerBorderColor = Color.FromArgb(255, 158, 176, 186);
        private static Color dayButtonPressedTopBackgroundColor = Color.FromArgb(255, 169, 222, 251);
        private static Color dayButtonPressedTopMiddleBackgroundColor = Color.FromArgb(255, 152, 208, 237);
        private static Color dayButtonPressedBottomMiddleBackgroundColor = Color.FromArgb(255, 130, 194, 228);
        private static Color dayButtonPressedBottomBackgroundColor = Color.FromArgb(255, 106, 182, 222);        
        /// <summary>
        /// This is the only default with an alpha that is neither 0 nor 255. 178 out of 255 gives
        /// about 0.70 opacity, so whatever is behind this outer border partly shows through.
        /// </summary>
        private static Color dayButtonHighlightedOuterBorderColor = Color.FromArgb(178, 153, 222, 253);
        private static Color dayButtonHighlightedInnerBorderColor = Color.FromArgb(255, 231, 245, 253);
        /// <summary>
        /// Highlighted and selected day cells use only Top and Bottom background entries, not the
        /// four bands used by the pressed state.
        /// </summary>
        private static Color dayButtonHighlightedTopBackgroundColor = Color.FromArgb(255, 241, 248, 253);
        private static Color dayButtonHighlightedBottomBackgroundColor = Color.FromArgb(255, 213, 239, 252);        
        /// <summary>
        /// The default selected outer border and the default selected bottom background hold the
        /// same bytes (166, 217, 244). They are still separate fields with separate enum cases.
        /// </summary>
        private static Color dayButtonSelectedOuterBorderColor = Color.FromArgb(255, 166, 217, 244);
        private static Color dayButtonSelectedInnerBorderColor = Color.FromArgb(255, 215, 240, 252);
        private static Color dayButtonSelectedTopBackgroundColor = Color.FromArgb(255, 227, 244, 252);
        private static Color dayButtonSelectedBottomBackgroundColor = Color.FromArgb(255, 166, 217, 244);
        /// <summary>
        /// Defaults to the same bytes as dayButtonPressedOuterBorderColor (44, 98, 139). The values
        /// are copies, so changing either property later does not affect the other.
        /// </summary>
        private static Color todayBorderColor = Color.FromArgb(255, 44, 98, 139);
        /// <summary>
        /// These three text colours are reached through SetPropertyFont, paired with a font family.
        /// SetPropertyColor has no cases for them, so passing a colour enum cannot change them.
        /// </summary>
        private static Color bodyFontColor = Colors.Black;
        private static Color headerForegroundTextColor = Colors.White;
        private static Color weekNameFontColor = Colors.Black;
        /// <summary>
        /// Three distinct FontFamily objects built from the same family name. Each is replaced
        /// independently when its property or SetPropertyFont assigns a new one.
        /// </summary>
        private static FontFamily bodyFontFamily = new System.Windows.Media.FontFamily("Microsoft Sans Serif");
        private static FontFamily headerFontFamily = new System.Windows.Media.FontFamily("Microsoft Sans Serif");
        private static FontFamily weekNameFontFamily = new System.Windows.Media.FontFamily("Microsoft Sans Serif");

        /// <summary>
        /// Static field initializers run in textual order, so this object is created after all the
        /// defaults above are assigned. The constructor does not read them, so the order only
        /// matters if it ever starts to.
        /// </summary>
        private static CalendarStyle instance = new CalendarStyle();

        /// <summary>
        /// Empty because all state is static and already initialised. Private, so code outside the
        /// class obtains the object only through Instance.
        /// </summary>
        private CalendarStyle()
        {
        }

        /// <summary>
        /// Always returns the same object, created during type initialisation; there is no lazy
        /// creation or locking here.
        /// </summary>
        public static CalendarStyle Instance
        {
            get
            {
                return instance;
            }
        }


        /// <summary>
        /// Translates one enum value plus ARGB bytes into an assignment of the matching colour
        /// property. The actual storage and notification happen in that property's setter. For
        /// example, SetPropertyColor(CalendarColorProperties.TodayBorderColor, 255, 255, 0, 0)
        /// stores opaque red in todayBorderColor and raises PropertyChanged with
        /// "TodayBorderColor". Byte parameters already confine each channel to 0–255, so no range
        /// check is needed.
        /// </summary>
        public void SetPropertyColor(CalendarColorProperties property, byte A, byte R, byte G, byte B)
        {
            // Color.FromArgb on bytes does not fail, so exceptions reaching this catch come from
            // the setter chain. Because PropertyChanged handlers run synchronously inside the
            // setter, it is mainly an exception thrown by a subscriber that ends up here.
            try
            {
                switch (property)
                {
                    // Each case assigns exactly one property. The backing field is written before
                    // the event is raised, so if a handler throws, the new colour is still stored.
                    case CalendarColorProperties.BodyBorderColor:
                        this.BodyBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.BodyBackgroundColor:
                        this.BodyBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    // Reaches HeaderBackgroundTextColor only. The header's other text colour,
                    // HeaderForegroundTextColor, is set through SetPropertyFont instead.
                    case CalendarColorProperties.HeaderBackgroundTextColor:
                        this.HeaderBackgroundTextColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.HeaderOuterBorderColor:
                        this.HeaderOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.HeaderTopInnerBorderColor:
                        this.HeaderTopInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.HeaderTopMiddleInnerBorderColor:
                        this.HeaderTopMiddleInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.HeaderBottomMiddleInnerBorderColor:
                        this.HeaderBottomMiddleInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.HeaderBottomInnerBorderColor:
                        this.HeaderBottomInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.HeaderTopBackgroundColor:
                        this.HeaderTopBackgroundColor = Color.FromArgb(A, R, G, B);                        
                        break;
                    case CalendarColorProperties.HeaderTopMiddleBackgroundColor:
                        this.HeaderTopMiddleBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.HeaderBottomMiddleBackgroundColor:
                        this.HeaderBottomMiddleBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.HeaderBottomBackgroundColor:
                        this.HeaderBottomBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    // Navigation-button cases run border, hover borders, hover backgrounds,
                    // pressed borders, pressed backgrounds, then the icon colours. Each maps
                    // one-to-one onto the property of the same name.
                    case CalendarColorProperties.NavigationButtonBorderColor:
                        this.NavigationButtonBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverTopOuterBorderColor:
                        this.NavigationButtonHoverTopOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverTopMiddleOuterBorderColor:
                        this.NavigationButtonHoverTopMiddleOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverBottomMiddleOuterBorderColor:
                        this.NavigationButtonHoverBottomMiddleOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverBottomOuterBorderColor:
                        this.NavigationButtonHoverBottomOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverTopInnerBorderColor:
                        this.NavigationButtonHoverTopInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverTopMiddleInnerBorderColor:
                        this.NavigationButtonHoverTopMiddleInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverBottomMiddleInnerBorderColor:
                        this.NavigationButtonHoverBottomMiddleInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverBottomInnerBorderColor:
                        this.NavigationButtonHoverBottomInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverTopBackgroundColor:
                        this.NavigationButtonHoverTopBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverTopMiddleBackgroundColor:
                        this.NavigationButtonHoverTopMiddleBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverBottomMiddleBackgroundColor:
                        this.NavigationButtonHoverBottomMiddleBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverBottomBackgroundColor:
                        this.NavigationButtonHoverBottomBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonPressedTopOuterBorderColor:
                        this.NavigationButtonPressedTopOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonPressedTopMiddleOuterBorderColor:
                        this.NavigationButtonPressedTopMiddleOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonPressedBottomMiddleOuterBorderColor:
                        this.NavigationButtonPressedBottomMiddleOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonPressedBottomOuterBorderColor:
                        this.NavigationButtonPressedBottomOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonPressedInnerBorderColor:
                        this.NavigationButtonPressedInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonPressedTopBackgroundColor:
                        this.NavigationButtonPressedTopBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonPressedTopMiddleBackgroundColor:
                        this.NavigationButtonPressedTopMiddleBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    // This is the extra Middle pressed background. It is the only five-band group,
                    // so code that builds enum values from band names must include it.
                    case CalendarColorProperties.NavigationButtonPressedMiddleBackgroundColor:
                        this.NavigationButtonPressedMiddleBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonPressedBottomMiddleBackgroundColor:
                        this.NavigationButtonPressedBottomMiddleBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonPressedBottomBackgroundColor:
                        this.NavigationButtonPressedBottomBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    // Six icon cases, a foreground and a background for each of the normal, hover
                    // and pressed states.
                    case CalendarColorProperties.NavigationButtonForegroundIconColor:
                        this.NavigationButtonForegroundIconColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonBackgroundIconColor:
                        this.NavigationButtonBackgroundIconColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverForegroundIconColor:
                        this.NavigationButtonHoverForegroundIconColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonHoverBackgroundIconColor:
                        this.NavigationButtonHoverBackgroundIconColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonPressedForegroundIconColor:
                        this.NavigationButtonPressedForegroundIconColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.NavigationButtonPressedBackgroundIconColor:
                        this.NavigationButtonPressedBackgroundIconColor = Color.FromArgb(A, R, G, B);
                        break;
                    // Days-of-week and day-button cases. Highlighted and selected states have only
                    // Top and Bottom background members here, matching their properties.
                    case CalendarColorProperties.DaysOfWeekBackgroundColor:
                        this.DaysOfWeekBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DaysOfWeekOuterBorderColor:
                        this.DaysOfWeekOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DaysOfWeekInnerBorderColor:
                        this.DaysOfWeekInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonPressedOuterBorderColor:
                        this.DayButtonPressedOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonPressedInnerBorderColor:
                        this.DayButtonPressedInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonPressedTopBackgroundColor:
                        this.DayButtonPressedTopBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonPressedTopMiddleBackgroundColor:
                        this.DayButtonPressedTopMiddleBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonPressedBottomMiddleBackgroundColor:
                        this.DayButtonPressedBottomMiddleBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonPressedBottomBackgroundColor:
                        this.DayButtonPressedBottomBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonHighlightedOuterBorderColor:
                        this.DayButtonHighlightedOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonHighlightedInnerBorderColor:
                        this.DayButtonHighlightedInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonHighlightedTopBackgroundColor:
                        this.DayButtonHighlightedTopBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonHighlightedBottomBackgroundColor:
                        this.DayButtonHighlightedBottomBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonSelectedOuterBorderColor:
                        this.DayButtonSelectedOuterBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonSelectedInnerBorderColor:
                        this.DayButtonSelectedInnerBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonSelectedTopBackgroundColor:
                        this.DayButtonSelectedTopBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case CalendarColorProperties.DayButtonSelectedBottomBackgroundColor:
                        this.DayButtonSelectedBottomBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    // This is the last mapped case. Font colours and HeaderDateFormat are not
                    // handled by this switch.
                    case CalendarColorProperties.TodayBorderColor:
                        this.TodayBorderColor = Color.FromArgb(A, R, G, B);
                        break;
                    // An enum value with no case falls through here. Nothing is stored and no
                    // PropertyChanged is raised, so the call has no visible effect.
                    default:
                        break;
                }
            }
            catch (Exception ex)
            {
                // Reports the exception instead of rethrowing, so the caller does not learn that
                // the assignment or a handler failed. StackFrame(0) is the frame of the method
                // running this line, and GetMethod().Name supplies its name as the context string.
                Models.Application.ApplicationModel.AppMsgBox.DebugMsg(ex, new StackFrame(0).GetMethod().Name);
            }
        }

        /// <summary>
        /// Sets a font family and its text colour as a pair for one of three text areas. It first
        /// constructs a new FontFamily from fontFamily, then sets the colour from the ARGB bytes.
        /// Unlike SetPropertyColor, it has no try/catch, so anything thrown by the FontFamily
        /// constructor or a PropertyChanged handler propagates to the caller.
        /// </summary>
        public void SetPropertyFont(CalendarFontProperties property, String fontFamily, byte A, byte R, byte G, byte B)
        {
            // A font enum value with no case leaves both the family and the colour unchanged.
            switch (property)
            {
                case CalendarFontProperties.BodyFont:
                    // The family is assigned before the colour, so subscribers receive two events,
                    // the family name first and then the colour name. If constructing the
                    // FontFamily throws, neither value changes. If a handler throws on the family
                    // event, the new family stays but the colour is not applied.
                    this.BodyFontFamily = new System.Windows.Media.FontFamily(fontFamily);
                    this.BodyFontColor = Color.FromArgb(A, R, G, B);
                    break;
                case CalendarFontProperties.HeaderFont:
                    // The header font pairs with HeaderForegroundTextColor, not with
                    // HeaderBackgroundTextColor.
                    this.HeaderFontFamily = new System.Windows.Media.FontFamily(fontFamily);
                    this.HeaderForegroundTextColor = Color.FromArgb(A, R, G, B);
                    break;
                case CalendarFontProperties.WeekNameFont:
                    // The week-name pairing uses WeekNameFontFamily and WeekNameFontColor, so one
                    // call updates both.
                    this.WeekNameFontFamily = new System.Windows.Media.FontFamily(fontFamily);
                    this.WeekNameFontColor = Color.FromArgb(A, R, G, B);
                    break;
                default:
                    break;
            }
        }

        #region Properties
        /// <summary>
        /// Every property in this region follows the same pattern. The getter returns the static
        /// field. The setter writes the static field and then raises PropertyChanged with the
        /// property's own name. There is no equality check, so assigning the current value again
        /// still notifies.
        /// </summary>
        public Color BodyBorderColor {
            get { return bodyBorderColor; }
            set
            {
                bodyBorderColor = value;
                OnPropertyChanged("BodyBorderColor");
            }
        }

        public Color BodyBackgroundColor {
            get { return bodyBackgroundColor; }
            set
            {
                bodyBackgroundColor = value;
                OnPropertyChanged("BodyBackgroundColor");
            }
        }
        
        /// <summary>
        /// The header properties cover an outer border, four inner-border bands, four background
        /// bands and a background text colour.
        /// </summary>
        public Color HeaderOuterBorderColor {
            get { return headerOuterBorderColor; }
            set
            {
                headerOuterBorderColor = value;
                OnPropertyChanged("HeaderOuterBorderColor");
            }
        }
        
        public Color HeaderTopInnerBorderColor {
            get { return headerTopInnerBorderColor; }
            set
            {
                headerTopInnerBorderColor = value;
                OnPropertyChanged("HeaderTopInnerBorderColor");
            }
        }

        public Color HeaderTopMiddleInnerBorderColor {
            get { return headerTopMiddleInnerBorderColor; }
            set
            {
                headerTopMiddleInnerBorderColor = value;
                OnPropertyChanged("HeaderTopMiddleInnerBorderColor");
            }
        }

        public Color HeaderBottomMiddleInnerBorderColor {
            get { return headerBottomMiddleInnerBorderColor; }
            set
            {
                headerBottomMiddleInnerBorderColor = value;
                OnPropertyChanged("HeaderBottomMiddleInnerBorderColor");
            }
        }

        public Color HeaderBottomInnerBorderColor {
            get { return headerBottomInnerBorderColor; }
            set
            {
                headerBottomInnerBorderColor = value;
                OnPropertyChanged("HeaderBottomInnerBorderColor");
            }
        }

        public Color HeaderTopBackgroundColor {
            get { return headerTopBackgroundColor; }
            set
            {
                headerTopBackgroundColor = value;
                OnPropertyChanged("HeaderTopBackgroundColor");
            }
        }

        public Color HeaderTopMiddleBackgroundColor {
            get { return headerTopMiddleBackgroundColor; }
            set
            {
                headerTopMiddleBackgroundColor = value;
                OnPropertyChanged("HeaderTopMiddleBackgroundColor");
            }
        }

        public Color HeaderBottomMiddleBackgroundColor {
            get { return headerBottomMiddleBackgroundColor; }
            set
            {
                headerBottomMiddleBackgroundColor = value;
                OnPropertyChanged("HeaderBottomMiddleBackgroundColor");
            }
        }

        public Color HeaderBottomBackgroundColor {
            get { return headerBottomBackgroundColor; }
            set
            {
                headerBottomBackgroundColor = value;
                OnPropertyChanged("HeaderBottomBackgroundColor");
            }
        }

        /// <summary>
        /// Its default is black, while HeaderForegroundTextColor defaults to white. The two are
        /// independent text colours for the header.
        /// </summary>
        public Color HeaderBackgroundTextColor {
            get { return headerBackgroundTextColor; }
            set
            {
                headerBackgroundTextColor = value;
                OnPropertyChanged("HeaderBackgroundTextColor");
            }
        }
        
        /// <summary>
        /// The navigation-button properties start here and run through the icon colours. Their
        /// order in this region follows the field order above.
        /// </summary>
        public Color NavigationButtonBorderColor {
            get { return navigationButtonBorderColor; }
            set
            {
                navigationButtonBorderColor = value;
                OnPropertyChanged("NavigationButtonBorderColor");
            }
        }
        
        public Color NavigationButtonHoverTopOuterBorderColor {
            get { return navigationButtonHoverTopOuterBorderColor; }
            set
            {
                navigationButtonHoverTopOuterBorderColor = value;
                OnPropertyChanged("NavigationButtonHoverTopOuterBorderColor");
            }
        }

        public Color NavigationButtonHoverTopMiddleOuterBorderColor {
            get { return navigationButtonHoverTopMiddleOuterBorderColor; }
            set
            {
                navigationButtonHoverTopMiddleOuterBorderColor = value;
                OnPropertyChanged("NavigationButtonHoverTopMiddleOuterBorderColor");
            }
        }

        public Color NavigationButtonHoverBottomMiddleOuterBorderColor {
            get { return navigationButtonHoverBottomMiddleOuterBorderColor; }
            set
            {
                navigationButtonHoverBottomMiddleOuterBorderColor = value;
                OnPropertyChanged("NavigationButtonHoverBottomMiddleOuterBorderColor");
            }
        }

        public Color NavigationButtonHoverBottomOuterBorderColor {
            get { return navigationButtonHoverBottomOuterBorderColor; }
            set
            {
                navigationButtonHoverBottomOuterBorderColor = value;
                OnPropertyChanged("NavigationButtonHoverBottomOuterBorderColor");
            }
        }

        public Color NavigationButtonHoverTopInnerBorderColor {
            get { return navigationButtonHoverTopInnerBorderColor; }
            set
            {
                navigationButtonHoverTopInnerBorderColor = value;
                OnPropertyChanged("NavigationButtonHoverTopInnerBorderColor");
            }
        }

        public Color NavigationButtonHoverTopMiddleInnerBorderColor {
            get { return navigationButtonHoverTopMiddleInnerBorderColor; }
            set
            {
                navigationButtonHoverTopMiddleInnerBorderColor = value;
                OnPropertyChanged("NavigationButtonHoverTopMiddleInnerBorderColor");
            }
        }

        public Color NavigationButtonHoverBottomMiddleInnerBorderColor {
            get { return navigationButtonHoverBottomMiddleInnerBorderColor; }
            set
            {
                navigationButtonHoverBottomMiddleInnerBorderColor = value;
                OnPropertyChanged("NavigationButtonHoverBottomMiddleInnerBorderColor");
            }
        }

        public Color NavigationButtonHoverBottomInnerBorderColor {
            get { return navigationButtonHoverBottomInnerBorderColor; }
            set
            {
                navigationButtonHoverBottomInnerBorderColor = value;
                OnPropertyChanged("NavigationButtonHoverBottomInnerBorderColor");
            }
        }

        public Color NavigationButtonHoverTopBackgroundColor {
            get { return navigationButtonHoverTopBackgroundColor; }
            set
            {
                navigationButtonHoverTopBackgroundColor = value;
                OnPropertyChanged("NavigationButtonHoverTopBackgroundColor");
            }
        }

        public Color NavigationButtonHoverTopMiddleBackgroundColor {
            get { return navigationButtonHoverTopMiddleBackgroundColor; }
            set
            {
                navigationButtonHoverTopMiddleBackgroundColor = value;
                OnPropertyChanged("NavigationButtonHoverTopMiddleBackgroundColor");
            }
        }

        public Color NavigationButtonHoverBottomMiddleBackgroundColor {
            get { return navigationButtonHoverBottomMiddleBackgroundColor; }
            set
            {
                navigationButtonHoverBottomMiddleBackgroundColor = value;
                OnPropertyChanged("NavigationButtonHoverBottomMiddleBackgroundColor");
            }
        }

        public Color NavigationButtonHoverBottomBackgroundColor {
            get { return navigationButtonHoverBottomBackgroundColor; }
            set
            {
                navigationButtonHoverBottomBackgroundColor = value;
                OnPropertyChanged("NavigationButtonHoverBottomBackgroundColor");
            }
        }
        
        /// <summary>
        /// Pressed-state navigation borders. NavigationButtonPressedInnerBorderColor is a single
        /// property rather than four bands.
        /// </summary>
        public Color NavigationButtonPressedTopOuterBorderColor {
            get { return navigationButtonPressedTopOuterBorderColor; }
            set
            {
                navigationButtonPressedTopOuterBorderColor = value;
                OnPropertyChanged("NavigationButtonPressedTopOuterBorderColor");
            }
        }

        public Color NavigationButtonPressedTopMiddleOuterBorderColor {
            get { return navigationButtonPressedTopMiddleOuterBorderColor; }
            set
            {
                navigationButtonPressedTopMiddleOuterBorderColor = value;
                OnPropertyChanged("NavigationButtonPressedTopMiddleOuterBorderColor");
            }
        }

        public Color NavigationButtonPressedBottomMiddleOuterBorderColor {
            get { return navigationButtonPressedBottomMiddleOuterBorderColor; }
            set
            {
                navigationButtonPressedBottomMiddleOuterBorderColor = value;
                OnPropertyChanged("NavigationButtonPressedBottomMiddleOuterBorderColor");
            }
        }

        public Color NavigationButtonPressedBottomOuterBorderColor {
            get { return navigationButtonPressedBottomOuterBorderColor; }
            set
            {
                navigationButtonPressedBottomOuterBorderColor = value;
                OnPropertyChanged("NavigationButtonPressedBottomOuterBorderColor");
            }
        }

        public Color NavigationButtonPressedInnerBorderColor {
            get { return navigationButtonPressedInnerBorderColor; }
            set
            {
                navigationButtonPressedInnerBorderColor = value;
                OnPropertyChanged("NavigationButtonPressedInnerBorderColor");
            }
        }

        public Color NavigationButtonPressedTopBackgroundColor {
            get { return navigationButtonPressedTopBackgroundColor; }
            set
            {
                navigationButtonPressedTopBackgroundColor = value;
                OnPropertyChanged("NavigationButtonPressedTopBackgroundColor");
            }
        }
        
        public Color NavigationButtonPressedTopMiddleBackgroundColor {
            get { return navigationButtonPressedTopMiddleBackgroundColor; }
            set
            {
                navigationButtonPressedTopMiddleBackgroundColor = value;
                OnPropertyChanged("NavigationButtonPressedTopMiddleBackgroundColor");
            }
        }

        /// <summary>
        /// The extra pressed background band, between TopMiddle and BottomMiddle, with its own
        /// notification name.
        /// </summary>
        public Color NavigationButtonPressedMiddleBackgroundColor {
            get { return navigationButtonPressedMiddleBackgroundColor; }
            set
            {
                navigationButtonPressedMiddleBackgroundColor = value;
                OnPropertyChanged("NavigationButtonPressedMiddleBackgroundColor");
            }
        }

        public Color NavigationButtonPressedBottomMiddleBackgroundColor {
            get { return navigationButtonPressedBottomMiddleBackgroundColor; }
            set
            {
                navigationButtonPressedBottomMiddleBackgroundColor = value;
                OnPropertyChanged("NavigationButtonPressedBottomMiddleBackgroundColor");
            }
        }

        public Color NavigationButtonPressedBottomBackgroundColor {
            get { return navigationButtonPressedBottomBackgroundColor; }
            set
            {
                navigationButtonPressedBottomBackgroundColor = value;
                OnPropertyChanged("NavigationButtonPressedBottomBackgroundColor");
            }
        }
        
        /// <summary>
        /// Icon colour properties for the three button states. Backgrounds default to transparent
        /// (alpha 0).
        /// </summary>
        public Color NavigationButtonForegroundIconColor {
            get { return navigationButtonForegroundIconColor; }
            set
            {
                navigationButtonForegroundIconColor = value;
                OnPropertyChanged("NavigationButtonForegroundIconColor");
            }
        }

        public Color NavigationButtonBackgroundIconColor {
            get { return navigationButtonBackgroundIconColor; }
            set
            {
                navigationButtonBackgroundIconColor = value;
                OnPropertyChanged("NavigationButtonBackgroundIconColor");
            }
        }
        
        public Color NavigationButtonHoverForegroundIconColor {
            get { return navigationButtonHoverForegroundIconColor; }
            set
            {
                navigationButtonHoverForegroundIconColor = value;
                OnPropertyChanged("NavigationButtonHoverForegroundIconColor");
            }
        }

        public Color NavigationButtonHoverBackgroundIconColor {
            get { return navigationButtonHoverBackgroundIconColor; }
            set
            {
                navigationButtonHoverBackgroundIconColor = value;
                OnPropertyChanged("NavigationButtonHoverBackgroundIconColor");
            }
        }

        public Color NavigationButtonPressedForegroundIconColor {
            get { return navigationButtonPressedForegroundIconColor; }
            set
            {
                navigationButtonPressedForegroundIconColor = value;
                OnPropertyChanged("NavigationButtonPressedForegroundIconColor");
            }
        }
        public Color NavigationButtonPressedBackgroundIconColor {
            get { return navigationButtonPressedBackgroundIconColor; }
            set
            {
                navigationButtonPressedBackgroundIconColor = value;
                OnPropertyChanged("NavigationButtonPressedBackgroundIconColor");
            }
        }
        
        /// <summary>
        /// Days-of-week properties. The outer border and background share the default white, so
        /// only the inner border contrasts until one is changed.
        /// </summary>
        public Color DaysOfWeekBackgroundColor {
            get { return daysOfWeekBackgroundColor; }
            set
            {
                daysOfWeekBackgroundColor = value;
                OnPropertyChanged("DaysOfWeekBackgroundColor");
            }
        }
        
        public Color DaysOfWeekOuterBorderColor {
            get { return daysOfWeekOuterBorderColor; }
            set
            {
                daysOfWeekOuterBorderColor = value;
                OnPropertyChanged("DaysOfWeekOuterBorderColor");
            }
        }

        public Color DaysOfWeekInnerBorderColor {
            get { return daysOfWeekInnerBorderColor; }
            set
            {
                daysOfWeekInnerBorderColor = value;
                OnPropertyChanged("DaysOfWeekInnerBorderColor");
            }
        }

        /// <summary>
        /// The day-button properties list Inner before Outer for each state, the reverse of the
        /// field order. The setters depend only on names, so the order has no effect.
        /// </summary>
        public Color DayButtonPressedInnerBorderColor {
            get { return dayButtonPressedInnerBorderColor; }
            set
            {
                dayButtonPressedInnerBorderColor = value;
                OnPropertyChanged("DayButtonPressedInnerBorderColor");
            }
        }

        public Color DayButtonPressedOuterBorderColor {
            get { return dayButtonPressedOuterBorderColor; }
            set
            {
                dayButtonPressedOuterBorderColor = value;
                OnPropertyChanged("DayButtonPressedOuterBorderColor");
            }
        }

        public Color DayButtonPressedTopBackgroundColor {
            get { return dayButtonPressedTopBackgroundColor; }
            set
            {
                dayButtonPressedTopBackgroundColor = value;
                OnPropertyChanged("DayButtonPressedTopBackgroundColor");
            }
        }

        public Color DayButtonPressedTopMiddleBackgroundColor {
            get { return dayButtonPressedTopMiddleBackgroundColor; }
            set
            {
                dayButtonPressedTopMiddleBackgroundColor = value;
                OnPropertyChanged("DayButtonPressedTopMiddleBackgroundColor");
            }
        }

        public Color DayButtonPressedBottomMiddleBackgroundColor {
            get { return dayButtonPressedBottomMiddleBackgroundColor; }
            set
            {
                dayButtonPressedBottomMiddleBackgroundColor = value;
                OnPropertyChanged("DayButtonPressedBottomMiddleBackgroundColor");
            }
        }

        public Color DayButtonPressedBottomBackgroundColor {
            get { return dayButtonPressedBottomBackgroundColor; }
            set
            {
                dayButtonPressedBottomBackgroundColor = value;
                OnPropertyChanged("DayButtonPressedBottomBackgroundColor");
            }
        }

        public Color DayButtonHighlightedInnerBorderColor {
            get { return dayButtonHighlightedInnerBorderColor; }
            set
            {
                dayButtonHighlightedInnerBorderColor = value;
                OnPropertyChanged("DayButtonHighlightedInnerBorderColor");
            }
        }

        /// <summary>
        /// The alpha-178 default is returned here unchanged. A caller that sets an alpha of 255
        /// makes this border fully opaque.
        /// </summary>
        public Color DayButtonHighlightedOuterBorderColor {
            get { return dayButtonHighlightedOuterBorderColor; }
            set
            {
                dayButtonHighlightedOuterBorderColor = value;
                OnPropertyChanged("DayButtonHighlightedOuterBorderColor");
            }
        }

        public Color DayButtonHighlightedTopBackgroundColor {
            get { return dayButtonHighlightedTopBackgroundColor; }
            set
            {
                dayButtonHighlightedTopBackgroundColor = value;
                OnPropertyChanged("DayButtonHighlightedTopBackgroundColor");
            }
        }

        public Color DayButtonHighlightedBottomBackgroundColor {
            get { return dayButtonHighlightedBottomBackgroundColor; }
            set
            {
                dayButtonHighlightedBottomBackgroundColor = value;
                OnPropertyChanged("DayButtonHighlightedBottomBackgroundColor");
            }
        }

        public Color DayButtonSelectedInnerBorderColor {
            get { return dayButtonSelectedInnerBorderColor; }
            set
            {
                dayButtonSelectedInnerBorderColor = value;
                OnPropertyChanged("DayButtonSelectedInnerBorderColor");
            }
        }

        public Color DayButtonSelectedOuterBorderColor {
            get { return dayButtonSelectedOuterBorderColor; }
            set
            {
                dayButtonSelectedOuterBorderColor = value;
                OnPropertyChanged("DayButtonSelectedOuterBorderColor");
            }
        }

        public Color DayButtonSelectedTopBackgroundColor {
            get { return dayButtonSelectedTopBackgroundColor; }
            set
            {
                dayButtonSelectedTopBackgroundColor = value;
                OnPropertyChanged("DayButtonSelectedTopBackgroundColor");
            }
        }

        public Color DayButtonSelectedBottomBackgroundColor {
            get { return dayButtonSelectedBottomBackgroundColor; }
            set
            {
                dayButtonSelectedBottomBackgroundColor = value;
                OnPropertyChanged("DayButtonSelectedBottomBackgroundColor");
            }
        }

        /// <summary>
        /// Defaults to the same colour as the pressed day outer border, but it is stored and
        /// notified separately.
        /// </summary>
        public Color TodayBorderColor {
            get { return todayBorderColor; }
            set
            {
                todayBorderColor = value;
                OnPropertyChanged("TodayBorderColor");
            }
        }

        /// <summary>
        /// The three text colours below are set by SetPropertyFont, each together with its font
        /// family, or directly through these setters.
        /// </summary>
        public Color BodyFontColor {
            get { return bodyFontColor; }
            set
            {
                bodyFontColor = value;
                OnPropertyChanged("BodyFontColor");
            }
        }
        
        public Color HeaderForegroundTextColor {
            get { return headerForegroundTextColor; }
            set
            {
                headerForegroundTextColor = value;
                OnPropertyChanged("HeaderForegroundTextColor");
            }
        }
        
        public Color WeekNameFontColor {
            get { return weekNameFontColor; }
            set
            {
                weekNameFontColor = value;
                OnPropertyChanged("WeekNameFontColor");
            }
        }
        
        /// <summary>
        /// Accepts any FontFamily reference, including null. The setter does no checking, so
        /// whatever is assigned is what bindings receive.
        /// </summary>
        public FontFamily BodyFontFamily {
            get { return bodyFontFamily; }
            set
            {
                bodyFontFamily = value;
                OnPropertyChanged("BodyFontFamily");
            }
        }

        public FontFamily HeaderFontFamily {
            get { return headerFontFamily; }
            set
            {
                headerFontFamily = value;
                OnPropertyChanged("HeaderFontFamily");
            }
        }
        
        public FontFamily WeekNameFontFamily {
            get { return weekNameFontFamily; }
            set
            {
                weekNameFontFamily = value;
                OnPropertyChanged("WeekNameFontFamily");
            }
        }

        /// <summary>
        /// Accepts any string, with no validation. A bad format pattern surfaces only where the
        /// string is later used to format a date, not at assignment. It is reachable only through
        /// this setter, since neither SetProperty method covers it.
        /// </summary>
        public String HeaderDateFormat {
            get { return headerDateFormat; }
            set
            {
                headerDateFormat = value;
                OnPropertyChanged("HeaderDateFormat");
            }
        }
        #endregion
        
        /// <summary>
        /// Central notifier for every setter. It sends this instance as the sender, so all events
        /// appear to come from Instance.
        /// </summary>
        private void OnPropertyChanged(String name)
        {
            // With no subscribers the event field is null. A setter then only stores its value,
            // and no event object is created.
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(name));
        }
    }
}
