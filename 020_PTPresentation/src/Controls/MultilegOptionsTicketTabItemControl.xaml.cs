/*
 * Code-behind for a multileg options order ticket tab that connects its controls to the view model
 * held in DataContext. The constructor applies the Telerik theme, formats the quantity and
 * delta-hedge up-downs as comma-grouped whole numbers, attaches triggers so that combo box
 * selection changes call named view-model methods, and sets up three binders for price changes.
 * Each time DataContext changes, the view model receives the ask and bid depth collection sources
 * from the control's resources, and the cash quote buy and sell buttons are rebound to it. Other
 * handlers push the user's edits, the grid sizes and the current quote into that view model, and
 * most of them cast DataContext directly, so it must be an OrderTicketMultilegOptionsTabViewModel
 * before they fire.
 */
using Models;
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media.Animation;
using PTPresentation.Util;
using PTPresentation.ViewModels;
using BridgeTraderInterfaces;
using Telerik.Windows.Controls;
using PTViewModel = PTPresentation.ViewModels;

namespace PTPresentation.Controls
{
	/// <summary>
	/// Interaction logic for MultilegOptionsTicketTabItemControl.xaml
	/// </summary>
	public partial class MultilegOptionsTicketTabItemControl : UserControl
	{
		/// <summary>
		/// Each of these three binders is attached to this control in the constructor and given the
		/// name of a view-model method for one price: the limit, the contingent stop or the
		/// contingent limit.
		/// </summary>
		private DataContextMethodViewActionBinder priceLimitValueChangedBinder;
		private DataContextMethodViewActionBinder priceContStopValueChangedBinder;
		private DataContextMethodViewActionBinder priceContLimitValueChangedBinder;

        public MultilegOptionsTicketTabItemControl()
        {
            // Set before InitializeComponent so the Telerik controls created from the XAML pick it
            // up; the property is static, so the theme applies to the whole application.
            StyleManager.ApplicationTheme = new Telerik.Windows.Controls.VistaTheme();
            this.InitializeComponent();

            // Subscribed after InitializeComponent, once the named elements exist.
            this.DataContextChanged += this.MultilegOptionsTicketTabItemControl_DataContextChanged;
            // Zero decimal digits with a comma group separator shows a value of 1500 as "1,500".
            this.DeltaHedgeAmountNumericUpDown.NumberFormatInfo.NumberDecimalDigits = 0;
            this.DeltaHedgeAmountNumericUpDown.NumberFormatInfo.NumberGroupSeparator = ",";

            // The trigger is named by its event; adding it to the combo box's Interaction triggers
            // attaches it, so each SelectionChanged runs the binder with method name
            // OnOrderTypeSelectionChanged.
            var triggerOrderType = new System.Windows.Interactivity.EventTrigger("SelectionChanged");
            triggerOrderType.Actions.Add(new DataContextMethodViewActionBinder { MethodName = "OnOrderTypeSelectionChanged" });
            System.Windows.Interactivity.Interaction.GetTriggers(OptionsOrderTypeComboBox).Add(triggerOrderType);

            var triggerOrderTypeExt = new System.Windows.Interactivity.EventTrigger("SelectionChanged");
            triggerOrderTypeExt.Actions.Add(new DataContextMethodViewActionBinder { MethodName = "OnOrderTypeExtSelectionChanged" });
            System.Windows.Interactivity.Interaction.GetTriggers(OptionsOrderTypeExtComboBox).Add(triggerOrderTypeExt);

            var triggerContingentExpanderExpanded = new System.Windows.Interactivity.EventTrigger("Expanded");
            var binderContingentExpanderExpanded = new DataContextMethodViewActionBinder { MethodName = "OnContingentExpanderExpanded" };
            triggerContingentExpanderExpanded.Actions.Add(binderContingentExpanderExpanded);
            
            var triggerContingentExpanderCollapsed = new System.Windows.Interactivity.EventTrigger("Collapsed");
            var binderContingentExpanderCollapsed = new DataContextMethodViewActionBinder { MethodName = "OnContingentExpanderCollapsed" };
            triggerContingentExpanderCollapsed.Actions.Add(binderContingentExpanderCollapsed);

            priceLimitValueChangedBinder = new PTPresentation.Util.DataContextMethodViewActionBinder();
            // Attach is called before MethodName is set.
            priceLimitValueChangedBinder.Attach(this);
            priceLimitValueChangedBinder.MethodName = "OnRequestedPriceChanged";

            priceContStopValueChangedBinder = new PTPresentation.Util.DataContextMethodViewActionBinder();
            priceContStopValueChangedBinder.Attach(this);
            priceContStopValueChangedBinder.MethodName = "OnRequestedContingentStopChanged";

            priceContLimitValueChangedBinder = new PTPresentation.Util.DataContextMethodViewActionBinder();
            priceContLimitValueChangedBinder.Attach(this);
            priceContLimitValueChangedBinder.MethodName = "OnRequestedContingentLimitChanged";

            // Quantity uses the same whole-number, comma-grouped display as the delta hedge
            // amount.
            QuantityNumericUpDown.NumberFormatInfo.NumberDecimalDigits = 0;
            QuantityNumericUpDown.NumberFormatInfo.NumberGroupSeparator = ",";
        }

        private void DeltaHedgeType_SelectionChanged(object sender, RoutedEventArgs e)
        {
        }

		private void priceContLimitUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
            if ((System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Shift) && (e.KeyCode == System.Windows.Forms.Keys.Tab))
            {

            }
            else if (e.KeyCode == System.Windows.Forms.Keys.Tab)
            {

            }
        }

		private void priceContStopUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
            if ((System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Shift) && (e.KeyCode == System.Windows.Forms.Keys.Tab))
            {

            }
            else if (e.KeyCode == System.Windows.Forms.Keys.Tab)
            {

            }
        }

        private void DeltaHedgeAmount_ValueChanged(object sender, RadRangeBaseValueChangedEventArgs e)
        {
            // IsManualDeltaHedge is set only for a change made while the up-down reports
            // IsHighlighted; changes at any other time leave the flag unchanged. The cast throws
            // if DataContext is another type.
            if (this.DeltaHedgeAmountNumericUpDown.IsHighlighted)
            {
                ((OrderTicketMultilegOptionsTabViewModel)this.DataContext).IsManualDeltaHedge = true;
            }
        }

        private void NumericUpDown_ValueChanged(object sender, RadRangeBaseValueChangedEventArgs e)
        {
            // With no view model yet there is nothing to validate against, so the change is
            // ignored.
            if (this.DataContext == null)
                return;

            // Run the command to validate that the new price is valid
            if (this.ExpirationTypeComboBox.Command != null)
                this.ExpirationTypeComboBox.Command.Execute(null);
        }

        private void datePicker_SelectionChanged(object sender, RoutedEventArgs e)
        {
            // A cleared date leaves ExpiryText as it was instead of formatting a missing value.
            if (!this.datePicker.SelectedDate.HasValue)
                return;

            ((OrderTicketMultilegOptionsTabViewModel)this.DataContext).ExpiryText = this.datePicker.SelectedDate.Value.ToString(Strings.Instance.PTStrings.GetValue("other.format.option.sheet.date.pattern"));
        }

        /// <summary>
        /// DatePickerText is refreshed from the current ExpiryText, so both fields show the same
        /// expiry after a value date is chosen.
        /// </summary>
        private void ForwardValueDateComboBox_SelectionChanged(object sender, RoutedEventArgs e)
        {
            // Update controls
            ((OrderTicketMultilegOptionsTabViewModel)this.DataContext).DatePickerText = ((OrderTicketMultilegOptionsTabViewModel)this.DataContext).ExpiryText;
        }

        /// <summary>
        /// The cast assumes a non-null DataContext is always an
        /// OrderTicketMultilegOptionsTabViewModel; another type throws here, and null skips the collections.
        /// </summary>
        private void MultilegOptionsTicketTabItemControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (this.DataContext != null)
            {
                ((OrderTicketMultilegOptionsTabViewModel)this.DataContext).AskCollection = (CollectionViewSource)this.Resources["AskDepthCollection"];
                ((OrderTicketMultilegOptionsTabViewModel)this.DataContext).BidCollection = (CollectionViewSource)this.Resources["BidDepthCollection"];
            }

            // Set sell/buy button enabled state
            Binding sellBinding = new Binding("IsSellButtonEnabled");
            // The source is the new context from the event arguments, and setting the binding
            // again replaces the one made for the previous context, so the buttons always follow
            // the view model now in use.
            sellBinding.Source = e.NewValue;
            BindingOperations.SetBinding(CashQuoteControl.sellButton, IsEnabledProperty, sellBinding);

            Binding buyBinding = new Binding("IsBuyButtonEnabled");
            buyBinding.Source = e.NewValue;
            BindingOperations.SetBinding(CashQuoteControl.buyButton, IsEnabledProperty, buyBinding);

            this.UpdateMarginDataVisibility();
        }

        private void UpdateMarginDataVisibility()
        {
            
        }

        private void MultilegOptionsTicketTabItemControl_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only these two property names lead to a refresh; changes to any other property are
            // ignored.
            if(e.PropertyName.Equals("IsSellButtonEnabled", StringComparison.InvariantCulture)
                        || e.PropertyName.Equals("IsBuyButtonEnabled", StringComparison.InvariantCulture))
            {
                this.UpdateMarginDataVisibility();
            }
        }


        private void MainGrid_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            // The default metadata value of IsInDesignModeProperty is true only inside a designer,
            // so sizes are not pushed into a view model at design time.
            bool isDesignMode = (bool)DesignerProperties.IsInDesignModeProperty.GetMetadata(typeof(DependencyObject)).DefaultValue;

            if (isDesignMode == false)
            {
                // A safe cast here, unlike the other handlers, so an unexpected or missing
                // DataContext is simply skipped.
                OrderTicketMultilegOptionsTabViewModel dataContext = this.DataContext as OrderTicketMultilegOptionsTabViewModel;

                if (dataContext != null)
                {
                    // Width adds the mid grid and the leg analytics grid, and height adds the mid
                    // grid and the grid below it; for example, widths of 600 and 250 give 850.
                    dataContext.ActualWidth = this.MidGrid.ActualWidth + this.LegAnalyticsGrid.ActualWidth;
                    dataContext.ActualHeight = this.MidGrid.ActualHeight + this.BelowGrid.ActualHeight;
                }
            }
        }

        public void SetCurrentQuote(Guid? quoteId, BridgeTraderBuyIndicator? quoteType)
        {
            // A null quote id leaves both fields unchanged; a null quote type updates only the id
            // and keeps the previous type.
            if (quoteId != null)
            {
                ((OrderTicketMultilegOptionsTabViewModel)this.DataContext).CurrentQuoteId = (Guid)quoteId;
                if (quoteType != null)
                    ((OrderTicketMultilegOptionsTabViewModel)this.DataContext).CurrentQuoteType = (BridgeTraderBuyIndicator)quoteType;
            }
        }

        private delegate void InitializeControlsDelegate();

        private delegate void UpdateControlsDelegate(PropertyChangedEventArgs e);
    }
}
