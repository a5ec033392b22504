#pragma warning disable 1591

namespace PTPresentation.Controls {
    
    
    /// <summary>
    /// OptionsTicketTabItemControl
    /// </summary>
    public partial class OptionsTicketTabItemControl : System.Windows.Controls.UserControl, System.Windows.Markup.IComponentConnector {
        
        
        #line 138 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.Grid TopLeftBoxGrid;
        
        #line default
        #line hidden
        
        
        #line 143 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal PTPresentation.Controls.LotsComboBox OptionsLotSizeComboBox;
        
        #line default
        #line hidden
        
        
        #line 158 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.RadioButton OptionsCallRadioButton;
        
        #line default
        #line hidden
        
        
        #line 163 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.RadioButton OptionsPutRadioButton;
        
        #line default
        #line hidden
        
        
        #line 180 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.ComboBox OptionsExpiriesComboBox;
        
        #line default
        #line hidden
        
        
        #line 192 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal Telerik.Windows.Controls.RadDatePicker datePicker;
        
        #line default
        #line hidden
        
        
        #line 231 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Forms.Integration.WindowsFormsHost OptionsStrikeWinFormHost;
        
        #line default
        #line hidden
        
        
        #line 416 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.ComboBox OptionsOrderTypeComboBox;
        
        #line default
        #line hidden
        
        
        #line 420 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Forms.Integration.WindowsFormsHost RequestedPriceWinFormHost;
        
        #line default
        #line hidden
        
        
        #line 434 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.ComboBox OptionsOrderTypeExtComboBox;
        
        #line default
        #line hidden
        
        
        #line 443 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.Expander ContingentExpander;
        
        #line default
        #line hidden
        
        
        #line 446 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.CheckBox OptionsContingentStopCheckBox;
        
        #line default
        #line hidden
        
        
        #line 460 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Forms.Integration.WindowsFormsHost StopPriceWinformHost;
        
        #line default
        #line hidden
        
        
        #line 469 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.ComboBox ContingentStopExtComboBox;
        
        #line default
        #line hidden
        
        
        #line 478 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.CheckBox OptionsContingentLimitCheckBox;
        
        #line default
        #line hidden
        
        
        #line 484 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Forms.Integration.WindowsFormsHost LimitPriceWinformHost;
        
        #line default
        #line hidden
        
        
        #line 491 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal PTPresentation.Controls.QuoteControl OptionsQuoteControl;
        
        #line default
        #line hidden
        
        
        #line 498 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal PTPresentation.Controls.OptionOrderButton OptionsSellButton;
        
        #line default
        #line hidden
        
        
        #line 499 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal PTPresentation.Controls.OptionOrderButton OptionsBuyButton;
        
        #line default
        #line hidden
        
        
        #line 500 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.TextBlock SellTextPanelUp;
        
        #line default
        #line hidden
        
        
        #line 501 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.TextBlock SellTextPanelDn;
        
        #line default
        #line hidden
        
        
        #line 502 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.TextBlock BuyTextPanelUp;
        
        #line default
        #line hidden
        
        
        #line 503 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
        internal System.Windows.Controls.TextBlock BuyTextPanelDn;
        
        #line default
        #line hidden
        
        private bool _contentLoaded;
        
        /// <summary>
        /// InitializeComponent
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        public void InitializeComponent() {
            if (_contentLoaded) {
                return;
            }
            _contentLoaded = true;
            System.Uri resourceLocater = new System.Uri("/PTPresentation;component/controls/optionstickettabitemcontrol.xaml", System.UriKind.Relative);
            
            #line 1 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
            System.Windows.Application.LoadComponent(this, resourceLocater);
            
            #line default
            #line hidden
        }
        
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1007:UseGenericsWhereAppropriate", Justification="Generated code.")]
        [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification="Generated code.")]
        internal System.Delegate _CreateDelegate(System.Type delegateType, string handler) {
            return System.Delegate.CreateDelegate(delegateType, this, handler);
        }
        
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1007:UseGenericsWhereAppropriate", Justification="Generated code.")]
        [System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification="Generated code.")]
        void System.Windows.Markup.IComponentConnector.Connect(int connectionId, object target) {
            switch (connectionId)
            {
            case 1:
            this.TopLeftBoxGrid = ((System.Windows.Controls.Grid)(target));
            return;
            case 2:
            this.OptionsLotSizeComboBox = ((PTPresentation.Controls.LotsComboBox)(target));
            return;
            case 3:
            this.OptionsCallRadioButton = ((System.Windows.Controls.RadioButton)(target));
            return;
            case 4:
            this.OptionsPutRadioButton = ((System.Windows.Controls.RadioButton)(target));
            return;
            case 5:
            this.OptionsExpiriesComboBox = ((System.Windows.Controls.ComboBox)(target));
            
            #line 184 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
            this.OptionsExpiriesComboBox.SelectionChanged += new System.Windows.Controls.SelectionChangedEventHandler(this.OptionsExpiriesComboBox_SelectionChanged);
            
            #line default
            #line hidden
            
            #line 185 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
            this.OptionsExpiriesComboBox.KeyUp += new System.Windows.Input.KeyEventHandler(this.OptionsExpiriesComboBox_KeyUp);
            
            #line default
            #line hidden
            return;
            case 6:
            this.datePicker = ((Telerik.Windows.Controls.RadDatePicker)(target));
            
            #line 195 "..\..\..\Controls\OptionsTicketTabItemControl.xaml"
            ((Telerik.Windows.Controls.RadDateTimePicker)(this.datePicker)).ParseDateTimeValue += new Telerik.Windows.Controls.RadDateTimePicker.ParseDateTimeEventHandler(this.datePicker_SelectionChanged);
            
            #line default
            #line hidden
            return;
            case 7:
            this.OptionsStrikeWinFormHost = ((System.Windows.Forms.Integration.WindowsFormsHost)(target));
            return;
            case 8:
            this.OptionsOrderTypeComboBox = ((System.Windows.Controls.ComboBox)(target));
            return;
            case 9:
            this.RequestedPriceWinFormHost = ((System.Windows.Forms.Integration.WindowsFormsHost)(target));
            return;
            case 10:
            this.OptionsOrderTypeExtComboBox = ((System.Windows.Controls.ComboBox)(target));
            return;
            case 11:
            this.ContingentExpander = ((System.Windows.Controls.Expander)(target));
            return;
            case 12:
            this.OptionsContingentStopCheckBox = ((System.Windows.Controls.CheckBox)(target));
            return;
            case 13:
            this.StopPriceWinformHost = ((System.Windows.Forms.Integration.WindowsFormsHost)(target));
            return;
            case 14:
            this.ContingentStopExtComboBox = ((System.Windows.Controls.ComboBox)(target));
            return;
            case 15:
            this.OptionsContingentLimitCheckBox = ((System.Windows.Controls.CheckBox)(target));
            return;
            case 16:
            this.LimitPriceWinformHost = ((System.Windows.Forms.Integration.WindowsFormsHost)(target));
            return;
            case 17:
            this.OptionsQuoteControl = ((PTPresentation.Controls.QuoteControl)(target));
            return;
            case 18:
            this.OptionsSellButton = ((PTPresentation.Controls.OptionOrderButton)(target));
            return;
            case 19:
            this.OptionsBuyButton = ((PTPresentation.Controls.OptionOrderButton)(target));
            return;
            case 20:
            this.SellTextPanelUp = ((System.Windows.Controls.TextBlock)(target));
            return;
            case 21:
            this.SellTextPanelDn = ((System.Windows.Controls.TextBlock)(target));
            return;
            case 22:
            this.BuyTextPanelUp = ((System.Windows.Controls.TextBlock)(target));
            return;
            case 23:
            this.BuyTextPanelDn = ((System.Windows.Controls.TextBlock)(target));
            return;
            }
            this._contentLoaded = true;
        }
    }
}

#pragma warning restore 1591
