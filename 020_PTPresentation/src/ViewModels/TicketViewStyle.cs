/*
 * Holds one shared set of colours, brushes, label font settings and display switches for the order
 * ticket view, raising PropertyChanged with the property's own name on every set so bound controls
 * can refresh. Only one object exists, reached through Instance. The colour and brush values live
 * in static fields and are process-wide, while the label and switch values are instance fields of
 * that single object. SetPropertyColor lets a caller choose a colour slot by TicketColorProperties
 * value and ARGB bytes. It builds a Color or a new SolidColorBrush to match the slot's type, then
 * goes through the ordinary setter so the same notification fires.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Media;

namespace PTPresentation.ViewModels
{
    public class TicketViewStyle : INotifyPropertyChanged
    {
        /// <summary>
        /// Raised only by OnPropertyChanged from the instance setters; there is no static event, so
        /// only subscribers of Instance hear changes to the static values.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        
        /// <summary>
        /// The colour and brush backing fields are static, so they are initialised once when the
        /// type is first used, before instance is created further down. Every reader going through
        /// Instance sees the same values.
        /// </summary>
        private static Color openTicketViewBackgroundTopGradientColor = Colors.White;
        /// <summary>
        /// Open and close backgrounds start identical, white at the top and WhiteSmoke at the
        /// bottom, so the two ticket states look the same until one pair is changed.
        /// </summary>
        private static Color openTicketViewBackgroundBottomGradientColor = Colors.WhiteSmoke;

        private static Color closeTicketViewBackgroundTopGradientColor = Colors.White;
        private static Color closeTicketViewBackgroundBottomGradientColor = Colors.WhiteSmoke;

        /// <summary>
        /// Alpha 255 makes this opaque; FromArgb takes alpha first, then red, green and blue.
        /// </summary>
        private static Color costSummaryPanelBackgroundColor = Color.FromArgb(255,113,255,255);
        /// <summary>
        /// Brush slots hold SolidColorBrush objects. SetPropertyColor replaces the whole brush
        /// rather than changing its Color, so listeners see a new object each time.
        /// </summary>
        private static Brush costSummaryPanelBorderColor = new SolidColorBrush(Colors.Gray);

        private static Brush mainLabelTextColor = new SolidColorBrush(Colors.Black);
        private static Brush legAnalyticsTextColor = new SolidColorBrush(Colors.Black);
        private static Brush controlBackgroundColor = new SolidColorBrush(Colors.WhiteSmoke);

        private static Brush dataDisplayBorder = new SolidColorBrush(Colors.Black);
        private static Color dataDisplayBackgroundTopGradientColor = Colors.WhiteSmoke;
        private static Color dataDisplayBackgroundBottomGradientColor = Colors.LightGray;
        private static Brush dataDisplayTextColor = new SolidColorBrush(Colors.Black);

        private static Brush groupBoxBorder = new SolidColorBrush(Colors.LightGray);
        private static Brush outerControlBorder = new SolidColorBrush(Colors.DarkGray);

        private static Brush tabPanelBorder = new SolidColorBrush(Colors.LightGray);
        private static Brush tabItemBorder = new SolidColorBrush(Colors.Gray);
        private static Color tabSelectedBackgroundTopGradientColor = Colors.White;
        private static Color tabSelectedBackgroundBottomGradientColor = Color.FromArgb(255,209,209,209);
        /// <summary>
        /// The unselected tab's top and bottom start with the same colour, so its gradient is flat
        /// until one end is changed.
        /// </summary>
        private static Color tabUnselectedBackgroundTopGradientColor = Color.FromArgb(255,224,223,227);
        private static Color tabUnselectedBackgroundBottomGradientColor = Color.FromArgb(255,224,223,227);

        private static Color contingentHeaderTopGradientColor = Color.FromArgb(255,239,239,243);
        private static Color contingentHeaderBottomGradientColor = Color.FromArgb(255,210,202,216);

        private static Brush accountPanelBorderColor = new SolidColorBrush(Colors.DarkGray);

        private static Brush indicativeDepthButtonBorderColor = new SolidColorBrush(Color.FromArgb(255,155,177,197));

        private static Brush orderConfirmationBackgroundColor = new SolidColorBrush(Colors.LightGray);
        private static Brush orderConfirmationDataBorderColor = new SolidColorBrush(Color.FromArgb(255,130,135,144));
        private static Brush orderConfirmationDataBackgroundColor = new SolidColorBrush(Colors.White);

        /// <summary>
        /// The sole instance, created during static initialisation after the colour fields above,
        /// so those fields already hold their defaults. The private constructor below blocks any
        /// other instance from outside the class.
        /// </summary>
        private static TicketViewStyle instance = new TicketViewStyle();
        private TicketViewStyle()
        {
        }

        /// <summary>
        /// Every consumer reaches the style through this property, and the getter returns the same
        /// object each time, so a change made through it is visible to every listener of that
        /// object.
        /// </summary>
        public static TicketViewStyle Instance
        {
            get
            {
                return instance;
            }
        }

        /// <summary>
        /// Maps a TicketColorProperties slot to its property and assigns a colour built from the
        /// four bytes, going through the property setter so PropertyChanged fires. Colour slots
        /// receive the Color itself, and brush slots receive a new SolidColorBrush of it. For
        /// example, TabItemBorder with 255, 128, 128, 128 sets TabItemBorder to a new opaque brush
        /// with red, green and blue each 128 and raises PropertyChanged("TabItemBorder"). A value
        /// with no case leaves everything unchanged.
        /// </summary>
        public void SetPropertyColor(TicketColorProperties property,byte A,byte R,byte G,byte B)
        {
            try
            {
                // Several enum names differ from the property they set; for example,
                // CostSummaryPanelBorderColor sets CostSummaryPanelBorder, and
                // DataDisplayBackgroundTopGradientColor sets DataDisplayTopBackgroundColor. The
                // notification always carries the property name, not the enum name.
                switch (property)
                {
                    case TicketColorProperties.CloseTicketViewBackgroundBottomGradientColor:
                        this.CloseTicketViewBackgroundBottomGradientColor = Color.FromArgb(A, R, G, B);
                        break;
                    case TicketColorProperties.CloseTicketViewBackgroundTopGradientColor:
                        this.CloseTicketViewBackgroundTopGradientColor = Color.FromArgb(A, R, G, B);
                        break;
                    case TicketColorProperties.ControlBackgroundColor:
                        // ControlBackgroundColor is a Brush despite its name, so this slot gets a
                        // brush, not a Color.
                        this.ControlBackgroundColor = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                    case TicketColorProperties.CostSummaryPanelBackgroundColor:
                        this.CostSummaryPanelBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case TicketColorProperties.CostSummaryPanelBorderColor:
                        this.CostSummaryPanelBorder = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                    case TicketColorProperties.DataDisplayBackgroundBottomGradientColor:
                        this.DataDisplayBottomBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case TicketColorProperties.DataDisplayBackgroundTopGradientColor:
                        this.DataDisplayTopBackgroundColor = Color.FromArgb(A, R, G, B);
                        break;
                    case TicketColorProperties.DataDisplayBorder:
                        this.DataDisplayBorder = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                    case TicketColorProperties.DataDisplayTextColor:
                        this.DataDisplayTextColor = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                    case TicketColorProperties.LegAnalyticsTextColor:
                        this.LegAnalyticsTextColor = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                    case TicketColorProperties.MainLabelTextColor:
                        this.MainLabelTextColor = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                    case TicketColorProperties.OpenTicketViewBackgroundBottomGradientColor:
                        this.OpenTicketViewBackgroundBottomGradientColor = Color.FromArgb(A, R, G, B);
                        break;
                    case TicketColorProperties.OpenTicketViewBackgroundTopGradientColor:
                        this.OpenTicketViewBackgroundTopGradientColor = Color.FromArgb(A, R, G, B);
                        break;
                    case TicketColorProperties.GroupBoxBorder:
                        this.GroupBoxBorder = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                    case TicketColorProperties.OuterControlBorder:
                        this.OuterControlBorder = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                    case TicketColorProperties.TabPanelBorder:
                        this.TabPanelBorder = new SolidColorBrush(Color.FromArgb(A,R,G,B));
                        break;
                    case TicketColorProperties.TabItemBorder:
                        this.TabItemBorder = new SolidColorBrush(Color.FromArgb(A,R,G,B));
                        break;
                    case TicketColorProperties.TabSelectedBackgroundTopGradientColor:
                        this.TabSelectedBackgroundTopGradientColor = Color.FromArgb(A, R, G, B);
                        break;
                    case TicketColorProperties.TabSelectedBackgroundBottomGradientColor:
                        this.TabSelectedBackgroundBottomGradientColor = Color.FromArgb(A, R, G, B);
                        break;
                    case TicketColorProperties.TabUnselectedBackgroundTopGradientColor:
                        this.TabUnselectedBackgroundTopGradientColor = Color.FromArgb(A, R, G, B);
                        break;
                    case TicketColorProperties.TabUnselectedBackgroundBottomGradientColor:
                        this.TabUnselectedBackgroundBottomGradientColor = Color.FromArgb(A, R, G, B);
                        break;
                    case TicketColorProperties.ContingentHeaderTopGradientColor:
                        this.ContingentHeaderBackgroundTopGradientColor = Color.FromArgb(A, R, G, B);
                        break;
                    case TicketColorProperties.ContingentHeaderBottomGradientColor:
                        this.ContingentHeaderBackgroundBottomGradientColor = Color.FromArgb(A, R, G, B);
                        break;  
                    case TicketColorProperties.AccountPanelBorder:
                        this.AccountPanelBorder = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                    case TicketColorProperties.IndicativeDepthButtonBorder: 
                        this.IndicativeDepthButtonBorder = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                    case TicketColorProperties.OrderConfirmationBackground:
                        this.OrderConfirmationBackgroundColor = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                    case TicketColorProperties.OrderConfirmationDataBorder:
                        this.OrderConfirmationDataBorder = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                    case TicketColorProperties.OrderConfirmationDataBackground:
                        this.OrderConfirmationDataBackgroundColor = new SolidColorBrush(Color.FromArgb(A, R, G, B));
                        break;
                }
            }
            catch (Exception e)
            {
                // Any exception from the assignments, or from a PropertyChanged handler run by a
                // setter, is handed to the application's debug message helper along with the
                // current method's name taken from the stack frame. It is not rethrown, so the
                // caller gets no sign of failure.
                Models.Application.ApplicationModel.AppMsgBox.DebugMsg(e, new System.Diagnostics.StackFrame(0).GetMethod().Name);
            }
        }

        /// <summary>
        /// Each colour and brush property follows this pattern: the getter returns the static
        /// field, and the setter stores the value and raises PropertyChanged with the property's
        /// name. The setter does not compare against the old value, so setting the same colour
        /// again still notifies.
        /// </summary>
        public Color OpenTicketViewBackgroundTopGradientColor
        {
            get
            { 
                return openTicketViewBackgroundTopGradientColor; 
            }
            
            set 
            { 
                openTicketViewBackgroundTopGradientColor = value;
                OnPropertyChanged("OpenTicketViewBackgroundTopGradientColor");
            }
        }

        public Color OpenTicketViewBackgroundBottomGradientColor
        {
            get 
            {
                return openTicketViewBackgroundBottomGradientColor; 
            }
            
            set 
            { 
                openTicketViewBackgroundBottomGradientColor = value;
                OnPropertyChanged("OpenTicketViewBackgroundBottomGradientColor");
            }
        }

        public Color CloseTicketViewBackgroundTopGradientColor
        {
            get 
            {
                return closeTicketViewBackgroundTopGradientColor; 
            }
            
            set 
            { 
                closeTicketViewBackgroundTopGradientColor = value;
                OnPropertyChanged("CloseTicketViewBackgroundTopGradientColor");
            }
        }

        public Color CloseTicketViewBackgroundBottomGradientColor
        {
            get 
            { 
                return closeTicketViewBackgroundBottomGradientColor; 
            }
            
            set 
            { 
                closeTicketViewBackgroundBottomGradientColor = value;
                OnPropertyChanged("CloseTicketViewBackgroundBottomGradientColor");
            }
        }

        public Color CostSummaryPanelBackgroundColor
        {
            get 
            { 
                return costSummaryPanelBackgroundColor; 
            }
            
            set 
            { 
                costSummaryPanelBackgroundColor = value;
                OnPropertyChanged("CostSummaryPanelBackgroundColor");
            }
        }

        /// <summary>
        /// Backed by costSummaryPanelBorderColor, but the notification uses the property name
        /// CostSummaryPanelBorder, which is the name a listener receives.
        /// </summary>
        public Brush CostSummaryPanelBorder
        {
            get 
            { 
                return costSummaryPanelBorderColor; 
            }
            
            set 
            { 
                costSummaryPanelBorderColor = value;
                OnPropertyChanged("CostSummaryPanelBorder");
            }
        }

        public Brush MainLabelTextColor
        {
            get 
            { 
                return mainLabelTextColor; 
            }
            
            set 
            { 
                mainLabelTextColor = value;
                OnPropertyChanged("MainLabelTextColor");
            }
        }

        public Brush LegAnalyticsTextColor
        {
            get 
            { 
                return legAnalyticsTextColor;
            }
            
            set 
            { 
                legAnalyticsTextColor = value;
                OnPropertyChanged("LegAnalyticsTextColor");
            }
        }

        public Brush ControlBackgroundColor
        {
            get 
            { 
                return controlBackgroundColor; 
            }
            
            set 
            { 
                controlBackgroundColor = value;
                OnPropertyChanged("ControlBackgroundColor");
            }
        }

        public Brush DataDisplayBorder
        {
            get 
            { 
                return dataDisplayBorder; 
            }
            
            set 
            { 
                dataDisplayBorder = value;
                OnPropertyChanged("DataDisplayBorder");
            }
        }

        /// <summary>
        /// Property and field names differ here: DataDisplayTopBackgroundColor reads
        /// dataDisplayBackgroundTopGradientColor, and the bottom property below reads
        /// dataDisplayBackgroundBottomGradientColor.
        /// </summary>
        public Color DataDisplayTopBackgroundColor
        {
            get 
            { 
                return dataDisplayBackgroundTopGradientColor; 
            }
            
            set 
            { 
                dataDisplayBackgroundTopGradientColor = value;
                OnPropertyChanged("DataDisplayTopBackgroundColor");
            }
        }

        public Color DataDisplayBottomBackgroundColor
        {
            get 
            { 
                return dataDisplayBackgroundBottomGradientColor; 
            }
            
            set 
            { 
                dataDisplayBackgroundBottomGradientColor = value;
                OnPropertyChanged("DataDisplayBottomBackgroundColor");
            }
        }

        public Brush DataDisplayTextColor
        {
            get 
            { 
                return dataDisplayTextColor; 
            }
            
            set 
            { 
                dataDisplayTextColor = value;
                OnPropertyChanged("DataDisplayTextColor");
            }
        }

        public Brush GroupBoxBorder
        {
            get 
            { 
                return groupBoxBorder; 
            }
            
            set 
            { 
                groupBoxBorder = value;
                OnPropertyChanged("GroupBoxBorder");
            }
        }

        public Brush OuterControlBorder
        {
            get 
            { 
                return outerControlBorder; 
            }
            
            set 
            { 
                outerControlBorder = value;
                OnPropertyChanged("OuterControlBorder");
            }
        }

        public Brush TabPanelBorder
        {
            get 
            { 
                return tabPanelBorder; 
            }
            
            set 
            { 
                tabPanelBorder = value;
                OnPropertyChanged("TabPanelBorder");
            }
        }

        public Brush TabItemBorder
        {
            get 
            { 
                return tabItemBorder; 
            }
            
            set 
            { 
                tabItemBorder = value;
                OnPropertyChanged("TabItemBorder");
            }
        }

        public Color TabSelectedBackgroundTopGradientColor
        {
            get 
            { 
                return tabSelectedBackgroundTopGradientColor; 
            }
            
            set 
            { 
                tabSelectedBackgroundTopGradientColor = value;
                OnPropertyChanged("TabSelectedBackgroundTopGradientColor");
            }
        }

        public Color TabSelectedBackgroundBottomGradientColor
        {
            get 
            { 
                return tabSelectedBackgroundBottomGradientColor; 
            }
            
            set 
            { 
                tabSelectedBackgroundBottomGradientColor = value;
                OnPropertyChanged("TabSelectedBackgroundBottomGradientColor");
            }
        }

        public Color TabUnselectedBackgroundTopGradientColor
        {
            get 
            { 
                return tabUnselectedBackgroundTopGradientColor;  
            }
            
            set 
            { 
                tabUnselectedBackgroundTopGradientColor = value;
                OnPropertyChanged("TabUnselectedBackgroundTopGradientColor");
            }
        }

        public Color TabUnselectedBackgroundBottomGradientColor
        {
            get 
            { 
                return tabUnselectedBackgroundBottomGradientColor; 
            }
            
            set 
            { 
                tabUnselectedBackgroundBottomGradientColor = value;
                OnPropertyChanged("TabUnselectedBackgroundBottomGradientColor");
            }
        }

        /// <summary>
        /// Backed by contingentHeaderTopGradientColor; SetPropertyColor reaches it through
        /// TicketColorProperties.ContingentHeaderTopGradientColor.
        /// </summary>
        public Color ContingentHeaderBackgroundTopGradientColor
        {
            get 
            { 
                return contingentHeaderTopGradientColor; 
            }
            
            set 
            { 
                contingentHeaderTopGradientColor = value;
                OnPropertyChanged("ContingentHeaderBackgroundTopGradientColor");
            }
        }

        public Color ContingentHeaderBackgroundBottomGradientColor
        {
            get 
            { 
                return contingentHeaderBottomGradientColor; 
            }
            
            set 
            { 
                contingentHeaderBottomGradientColor = value;
                OnPropertyChanged("ContingentHeaderBackgroundBottomGradientColor");
            }
        }

        public Brush AccountPanelBorder
        {
            get 
            { 
                return accountPanelBorderColor; 
            }
            
            set 
            { 
                accountPanelBorderColor = value;
                OnPropertyChanged("AccountPanelBorder");
            }
        }

        public Brush IndicativeDepthButtonBorder
        {
            get 
            { 
                return indicativeDepthButtonBorderColor; 
            }

            set 
            { 
                indicativeDepthButtonBorderColor = value;
                OnPropertyChanged("IndicativeDepthButtonBorder");
            }
        }

        /// <summary>
        /// Despite the Color suffix this holds a Brush, as do OrderConfirmationDataBackgroundColor
        /// and MainLabelTextColor.
        /// </summary>
        public Brush OrderConfirmationBackgroundColor
        {
            get 
            { 
                return orderConfirmationBackgroundColor; 
            }
            
            set 
            { 
                orderConfirmationBackgroundColor = value;
                OnPropertyChanged("OrderConfirmationBackgroundColor");
            }
        }

        public Brush OrderConfirmationDataBorder
        {
            get 
            { 
                return orderConfirmationDataBorderColor; 
            }
            
            set 
            { 
                orderConfirmationDataBorderColor = value;
                OnPropertyChanged("OrderConfirmationDataBorder");
            }
        }

        public Brush OrderConfirmationDataBackgroundColor
        {
            get 
            { 
                return orderConfirmationDataBackgroundColor; 
            }
            
            set 
            {
                orderConfirmationDataBackgroundColor = value;
                OnPropertyChanged("OrderConfirmationDataBackgroundColor");
            }
        }

        private static GradientStop topStopColor = new GradientStop(Colors.White, 0.7);

        /// <summary>
        /// The label settings and switches from here down are instance fields of the single object,
        /// initialised when instance is constructed. None of them can be set through
        /// SetPropertyColor.
        /// </summary>
        private FontStyle labelFontStyle = FontStyles.Normal;
        private double labelFontSize = 12;
        private FontWeight labelFontWeight = FontWeights.Normal;
        /// <summary>
        /// These two fields have no initialiser, so LabelFontFamily and LabelForeground read as
        /// null until assigned.
        /// </summary>
        private FontFamily labelFontFamily;
        private Brush labelForeground;
        /// <summary>
        /// LabelForegroundColor is a separate Color value. Nothing here keeps it in step with the
        /// LabelForeground brush, so setting one leaves the other unchanged.
        /// </summary>
        private Color labelForegroundColor = Colors.Black;

        private bool showDottedLine;
        /// <summary>
        /// ShowCommission starts true; the other three switches start false as bool defaults.
        /// </summary>
        private bool showCommission = true;
        private bool showMarginImplication;
        private bool usePipsStyleForSellBuyBottons;

        public FontFamily LabelFontFamily
        {
            get
            {
                return labelFontFamily;
            }
            set
            {
                labelFontFamily = value;
                OnPropertyChanged("LabelFontFamily");
            }
        }

        public FontStyle LabelFontStyle
        {
            get
            {
                return labelFontStyle;
            }
            set
            {
                labelFontStyle = value;
                OnPropertyChanged("LabelFontStyle");
            }
        }

        /// <summary>
        /// Starts at 12 and is not range-checked, so any double, including zero or a negative
        /// value, is stored and announced.
        /// </summary>
        public double LabelFontSize
        {
            get
            {
                return labelFontSize;
            }
            set
            {
                labelFontSize = value;
                OnPropertyChanged("LabelFontSize");
            }
        }

        public FontWeight LabelFontWeight
        {
            get
            {
                return labelFontWeight;
            }
            set
            {
                labelFontWeight = value;
                OnPropertyChanged("LabelFontWeight");
            }
        }
 
        public Brush LabelForeground
        {
            get
            { return labelForeground; }
            set
            {
                labelForeground = value;
                OnPropertyChanged("LabelForeground");
            }
        }

        public Color LabelForegroundColor
        {
            get 
            { 
                return labelForegroundColor; 
            }
            
            set 
            { 
                labelForegroundColor = value; 
                OnPropertyChanged("LabelForegroundColor"); 
            } 
        }

        public bool ShowDottedLine
        {
            get 
            { 
                return showDottedLine; 
            }
            
            set 
            { 
                showDottedLine = value; 
                OnPropertyChanged("ShowDottedLine"); 
            }
        }

        public bool ShowCommission
        {
            get 
            { 
                return showCommission; 
            }
            
            set 
            { 
                showCommission = value; 
                OnPropertyChanged("ShowCommission"); 
            }
        }

        public bool ShowMarginImplication
        {
            get 
            { 
                return showMarginImplication; 
            }
            
            set 
            { 
                showMarginImplication = value; 
                OnPropertyChanged("ShowMarginImplication"); 
            }
        }

        /// <summary>
        /// The property is spelled Buttons while its field is usePipsStyleForSellBuyBottons; the
        /// notification uses the property spelling.
        /// </summary>
        public bool UsePipsStyleForSellBuyButtons
        {
            get 
            { 
                return usePipsStyleForSellBuyBottons; 
            }
            
            set 
            { 
                usePipsStyleForSellBuyBottons = value; 
                OnPropertyChanged("UsePipsStyleForSellBuyButtons"); 
            }
        }

        /// <summary>
        /// Shared raise helper for every setter. When no handler is attached the event is skipped
        /// and the stored value still stands.
        /// </summary>
        private void OnPropertyChanged(string name)
        {
            // Copying the delegate first means a subscriber removed between the null check and the
            // call cannot leave a null to invoke.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }
    }
}
