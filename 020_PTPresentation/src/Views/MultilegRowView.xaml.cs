/*
 * A row editor for one option leg. It stays hidden until a data context arrives, then sets the
 * strike and quantity number formats and listens to the leg's PropertyChanged. User actions are
 * written back to the LegViewModel: date and expiry selections keep ExpiryText and DatePickerText
 * in step, and the call/put toggle sets the option side and its label. Each number spinner has an
 * overlay text box laid over it, and focus decides which of the two is visible. When the leg
 * reports an invalid strike, the use-delta toggle's command runs; leaving the strike spinner while
 * that toggle is checked unchecks it.
 */
using PTPresentation.Util;
using PTPresentation.ViewModels;
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;


namespace PTPresentation.Views
{
    /// <summary>
    /// Interaction logic for MultilegRowView.xaml
    /// </summary>
    public partial class MultilegRowView : UserControl
    {
        protected static readonly decimal MAX_VALUE = 2000000000;
        #region constructor
        public MultilegRowView() : base()
        {
            this.InitializeComponent();
            this.DataContextChanged +=        new DependencyPropertyChangedEventHandler(MultilegRowView_DataContextChanged);
            // Hidden keeps the row's layout space reserved while it has no leg; the first data
            // context change makes it visible.
            Visibility = Visibility.Hidden;
        }
        #endregion

        #region  private methods
        private delegate void InitializeControlsDelegate();

        /// <summary>
        /// Expects a LegViewModel; any other non-null context throws on the cast. The old leg's
        /// PropertyChanged subscription is removed, and a null context subscribes to nothing.
        /// </summary>
        private void MultilegRowView_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // These format settings are applied again on every context change: the strike shows
            // two decimal places, and the quantity shows no decimals with a comma as the group
            // separator.
            StrikeNumericUpDown.NumberFormatInfo.NumberDecimalDigits = 2;
            QuantityNumericUpDown.NumberFormatInfo.NumberDecimalDigits = 0;
            QuantityNumericUpDown.NumberFormatInfo.NumberGroupSeparator = ",";
            Visibility = Visibility.Visible;

            // The old leg must be unsubscribed here, or a leg that this row no longer shows would
            // still run this row's handler.
            var oldLeg = e.OldValue as LegViewModel;
            if (oldLeg != null)
            {
                oldLeg.PropertyChanged -= MultilegRowView_PropertyChanged;
            }
            if (DataContext != null)
            {
                ((LegViewModel)DataContext).PropertyChanged += MultilegRowView_PropertyChanged;
            }
        }

        /// <summary>
        /// A cleared date returns early, so ExpiryText keeps its last value instead of being
        /// blanked; otherwise the date is formatted with the localized option-sheet date pattern.
        /// </summary>
        private void datePicker_SelectionChanged(object sender, RoutedEventArgs e)
        {
            if (!datePicker.SelectedDate.HasValue) { return; }
            ((LegViewModel)DataContext).ExpiryText = datePicker.SelectedDate.Value.ToString(Strings.Instance.PTStrings.GetValue("other.format.option.sheet.date.pattern"));
        }

        /// <summary>
        /// The view model's ExpiryText is treated as the source of truth and copied into
        /// DatePickerText after an expiry choice.
        /// </summary>
        private void OptionsExpiriesComboBox_SelectionChanged(object sender, RoutedEventArgs e)
        {
            ((LegViewModel)DataContext).DatePickerText = ((LegViewModel)DataContext).ExpiryText;
        }
        /// <summary>
        /// Same copy as the expiry combo box, so a cut-time change also resyncs the date picker
        /// text.
        /// </summary>
        private void OptionsExpiriesCutTime_SelectionChanged(object sender, RoutedEventArgs e)
        {
            ((LegViewModel)DataContext).DatePickerText = ((LegViewModel)DataContext).ExpiryText;
        }
        private void CallPutToggle_Checked(object sender, RoutedEventArgs e)
        {
            // The side is read from IsChecked, not from the event that fired. Unchecked (false)
            // means Call; checked (true) or indeterminate (null) both fall through to Put.
            if (CallPutToggle.IsChecked == false)
            {
                ((LegViewModel)DataContext).PTOptionSide = BridgeTraderInterfaces.BridgeTraderOptionType.Call;
                ((LegViewModel)DataContext).CallPutString = Strings.Instance.Call; //Call
            }
            else
            {
                ((LegViewModel)DataContext).PTOptionSide = BridgeTraderInterfaces.BridgeTraderOptionType.Put;
                ((LegViewModel)DataContext).CallPutString = Strings.Instance.Put; //Put
            }
        }
        private delegate void UpdateControlsDelegate(PropertyChangedEventArgs e);

        /// <summary>
        /// The sender is cast to LegViewModel. Only a change of IsStrikeValid to false acts,
        /// running the delta toggle's command with a null parameter; a toggle with no command is
        /// skipped.
        /// </summary>
        private void MultilegRowView_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "IsStrikeValid" && !((LegViewModel)sender).IsStrikeValid)
            {
                if (UseDeltaForStrikeToggle.Command != null)
                {
                    UseDeltaForStrikeToggle.Command.Execute(null);
                }
            }
        }
        #endregion

        private void QuantityNumericUpDown_GotFocus(object sender, RoutedEventArgs e)
        {
            // The spinner now has focus, so the overlay is hidden to let the user edit the spinner
            // directly.
            QuantityNumericUpDownTextBox.Visibility = Visibility.Hidden;
        }

        private void QuantityNumericUpDown_Loaded(object sender, RoutedEventArgs e)
        {
            // Any sender that is not a RadNumericUpDown is ignored.
            if (!(sender is Telerik.Windows.Controls.RadNumericUpDown)) { return; }

            var num = sender as Telerik.Windows.Controls.RadNumericUpDown;
            QuantityNumericUpDownTextBox.Width = num.Width;
            // A negative left margin equal to the spinner's rendered width pulls the overlay back
            // over it; a spinner 80 wide gives a left margin of -80. ActualWidth is used because
            // layout has run by the time Loaded fires.
            QuantityNumericUpDownTextBox.Margin = new Thickness(num.ActualWidth * -1,
                num.Margin.Top,
                num.Margin.Right,
                num.Margin.Bottom);

        }

        private void QuantityNumericUpDownTextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            // A click on the overlay passes focus to the spinner, whose GotFocus handler then
            // hides the overlay.
            QuantityNumericUpDown.Focus();
        }

        private void QuantityNumericUpDown_LostFocus(object sender, RoutedEventArgs e)
        {
            // The overlay is shown again once the spinner loses focus.
            QuantityNumericUpDownTextBox.Visibility = Visibility.Visible;
        }

        private void StrikeNumericUpDown_GotFocus(object sender, RoutedEventArgs e)
        {
            StrikeNumericUpDownTextBox.Visibility = Visibility.Hidden;
        }

        private void StrikeNumericUpDown_Loaded(object sender, RoutedEventArgs e)
        {
            if (!(sender is Telerik.Windows.Controls.RadNumericUpDown)) { return; }

            var textBox = sender as Telerik.Windows.Controls.RadNumericUpDown;
            StrikeNumericUpDownTextBox.Width = textBox.Width;
            // Same placement as the quantity overlay: matching width, shifted left by the strike
            // spinner's actual width.
            StrikeNumericUpDownTextBox.Margin = new Thickness(textBox.ActualWidth * -1,
                textBox.Margin.Top,
                textBox.Margin.Right,
                textBox.Margin.Bottom);

        }

        private void StrikeNumericUpDownTextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            StrikeNumericUpDown.Focus();
        }

        private void StrikeNumericUpDown_LostFocus(object sender, RoutedEventArgs e)
        {
            StrikeNumericUpDownTextBox.Visibility = Visibility.Visible;
        }

        private void StrikeNumericUpDown_LostKeyboardFocus(object sender, System.Windows.Input.KeyboardFocusChangedEventArgs e)
        {
            // Runs only in delta mode. If the new focus target is a named element that
            // WpfHelper.FindChildElement cannot find inside the strike spinner, focus has left the
            // field and delta mode is switched off. A non-FrameworkElement target leaves the
            // toggle as it is.
            if (UseDeltaForStrikeToggle.IsChecked == true)
            {
                var el = e.NewFocus as FrameworkElement;
                if (el != null)
                {
                    var elem = WpfHelper.FindChildElement(StrikeNumericUpDown, el.Name);
                    if (elem == null)
                    {
                        UseDeltaForStrikeToggle.IsChecked = false;
                    }
                }
            }
        }

        private void NumericUpDown_ValueChanged(object sender, Telerik.Windows.Controls.RadRangeBaseValueChangedEventArgs e)
        {
            // Value changes that arrive before a leg is attached are ignored; after that, every
            // spinner value change reruns the call/put toggle's command.
            if (DataContext == null) { return; }
            if (CallPutToggle.Command != null)
            {
                CallPutToggle.Command.Execute(null);
            }
        }

        private void LegCurrencyToggle_Checked(object sender, RoutedEventArgs e)
        {

        }
        
        private void MultilegOptionsTicketTabItemControl_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName.Equals("IsSellButtonEnabled", StringComparison.InvariantCulture) || e.PropertyName.Equals("IsBuyButtonEnabled", StringComparison.InvariantCulture))
            {

            }
        }
    }
}
