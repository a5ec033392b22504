/*
 * Code-behind for a control that carries one quote's display data and, when its click handler
 * runs, makes that quote current on an enclosing MultilegOptionsTicketTabItemControl. All quote
 * data reaches it through ten nullable dependency properties, each defaulting to null, so XAML can
 * bind them. The click handler searches upward from this control for that ancestor and passes it
 * QuoteId and QuoteType. Nothing happens when there is no such ancestor or no QuoteId.
 */
using System.Windows;
using System.Windows.Controls;
using BridgeTraderInterfaces;
using System;
using PTPresentation.Util;

namespace PTPresentation.Controls
{
    /// <summary>
    /// Interaction logic for MultilegOptionDepthButton.xaml
    /// </summary>
    public partial class MultilegOptionDepthButton
    {
        /// <summary>
        /// Each registration name must match its CLR wrapper below so bindings resolve. Every
        /// property is a nullable or reference type with a null default, so an unbound property
        /// reads as null rather than false, zero or an empty Guid.
        /// </summary>
        public static DependencyProperty IsBidDepthProperty = DependencyProperty.Register("IsBidDepth", typeof(System.Boolean?), typeof(MultilegOptionDepthButton), new FrameworkPropertyMetadata(null));
        public static DependencyProperty IsAskDepthProperty = DependencyProperty.Register("IsAskDepth", typeof(System.Boolean?), typeof(MultilegOptionDepthButton), new FrameworkPropertyMetadata(null));
        public static DependencyProperty IsBankShownProperty = DependencyProperty.Register("IsBankShown", typeof(System.Boolean?), typeof(MultilegOptionDepthButton), new FrameworkPropertyMetadata(null));
        public static DependencyProperty QuoteStatusProperty = DependencyProperty.Register("QuoteStatus", typeof(System.String), typeof(MultilegOptionDepthButton), new FrameworkPropertyMetadata(null));
        public static DependencyProperty BankNameProperty = DependencyProperty.Register("BankName", typeof(System.String), typeof(MultilegOptionDepthButton), new FrameworkPropertyMetadata(null));
        public static DependencyProperty QuoteSizeProperty = DependencyProperty.Register("QuoteSize", typeof(System.String), typeof(MultilegOptionDepthButton), new FrameworkPropertyMetadata(null));
        public static DependencyProperty QuotePriceProperty = DependencyProperty.Register("QuotePrice", typeof(System.String), typeof(MultilegOptionDepthButton), new FrameworkPropertyMetadata(null));
        public static DependencyProperty SortOrderKeyProperty = DependencyProperty.Register("SortOrderKey", typeof(System.Int32?), typeof(MultilegOptionDepthButton), new FrameworkPropertyMetadata(null));
        public static DependencyProperty QuoteIdProperty = DependencyProperty.Register("QuoteId", typeof(System.Guid?), typeof(MultilegOptionDepthButton), new FrameworkPropertyMetadata(null));
        /// <summary>
        /// QuoteType is registered with the nullable enum type, matching its wrapper, so it can
        /// stay unset and be passed on as null.
        /// </summary>
        public static DependencyProperty QuoteTypeProperty = DependencyProperty.Register("QuoteType", typeof(BridgeTraderBuyIndicator?), typeof(MultilegOptionDepthButton), new FrameworkPropertyMetadata(null));
        public MultilegOptionDepthButton()
        {
            InitializeComponent();
        }
        public System.Boolean? IsBidDepth
        {
            // The as cast turns the boxed value back into a nullable; an unset property gives
            // null, so callers must treat null as no value rather than as false.
            get { return GetValue(IsBidDepthProperty) as System.Boolean?; }
            set { SetValue(IsBidDepthProperty, value); }
        }

        public System.Boolean? IsAskDepth
        {
            get { return GetValue(IsAskDepthProperty) as System.Boolean?; }
            set { SetValue(IsAskDepthProperty, value); }
        }
        public System.Boolean? IsBankShown
        {
            get { return GetValue(IsBankShownProperty) as System.Boolean?; }
            set { SetValue(IsBankShownProperty, value); }
        }
        public System.String QuoteStatus
        {
            get { return GetValue(QuoteStatusProperty) as System.String; }
            set { SetValue(QuoteStatusProperty, value); }
        }
        public System.String BankName
        {
            get { return GetValue(BankNameProperty) as System.String; }
            set { SetValue(BankNameProperty, value); }
        }
        public System.String QuoteSize
        {
            get { return GetValue(QuoteSizeProperty) as System.String; }
            set { SetValue(QuoteSizeProperty, value); }
        }
        public System.String QuotePrice
        {
            get { return GetValue(QuotePriceProperty) as System.String; }
            set { SetValue(QuotePriceProperty, value); }
        }
        public System.Int32? SortOrderKey
        {
            get { return GetValue(SortOrderKeyProperty) as System.Int32?; }
            set { SetValue(SortOrderKeyProperty, value); }
        }
        public System.Guid? QuoteId
        {
            get { return GetValue(QuoteIdProperty) as System.Guid?; }
            set { SetValue(QuoteIdProperty, value); }
        }
        public System.Nullable<BridgeTraderInterfaces.BridgeTraderBuyIndicator> QuoteType
        {
            get { return GetValue(QuoteTypeProperty) as System.Nullable<BridgeTraderInterfaces.BridgeTraderBuyIndicator>; }
            set { SetValue(QuoteTypeProperty, value); }
        }
        /// <summary>
        /// Both the ancestor and a QuoteId are required; QuoteType is passed on as it is and may be
        /// null. The handler does not mark the event as handled.
        /// </summary>
        private void MultilegOptionDepthButton_Clicked(object sender, RoutedEventArgs e)
        {
            var multilegControl = WpfHelper.FindAncestorParent<MultilegOptionsTicketTabItemControl>(this);
            if (multilegControl != null)
            {
                // A quote without an identifier is ignored, so an unbound QuoteId cannot change
                // the ticket's current quote.
                if (QuoteId!=null)
                {
                     multilegControl.SetCurrentQuote(QuoteId, QuoteType);                                                            
                }
            }
        }
       
    }
}
