/*
 * Hosts four WinForms NumericUpDown spinners for strike, requested price, contingent stop and
 * contingent limit inside the options ticket, and keeps them in step with an
 * OrderTicketOptionsTabViewModel. When the DataContext changes, the quote buttons' IsEnabled
 * bindings are pointed at the new view model and the old view model's PropertyChanged handler is
 * removed. InitializeUpDownControls then loads ranges, formats and clamped values and subscribes
 * to the new view model. View-model PropertyChanged events are marshalled to UpdateUpDownControls
 * or UpdateExpiryComboBox, and spinner ValueChanged events write back and call
 * DataContextMethodViewActionBinder by method name. Label font and colour follow
 * TicketViewStyle.Instance, and hover and enable state toggle the buy and sell text panels.
 */
using PTPresentation.Util;
using System;
using System.ComponentModel;using PTPresentation.Commands;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Interactivity;
using System.Windows.Forms.Integration;
using PTPresentation.ViewModels;
using CybeBex.Strings;
using System.Windows.Media;

using Telerik.Windows.Data;
using Telerik.Windows.Controls.GridView;      // GridView and Columns

using Telerik.Windows.Controls;
using System.Reflection;
using System.Windows.Controls.Primitives;

using EventTrigger = System.Windows.Interactivity.EventTrigger;

namespace PTPresentation.Controls
{
    /// <summary>
    /// Interaction logic for OptionsTicketTabItemControl.xaml
    /// </summary>
    public partial class OptionsTicketTabItemControl : UserControl
    {
		/// <summary>
		/// Public WinForms spinner that the constructor places into OptionsStrikeWinFormHost. Its
		/// Minimum, Maximum, Increment, DecimalPlaces and Value come from the view model's
		/// OptionsStrike* properties. The other three spinners copy its Font and ForeColor, so it
		/// is styled first.
		/// </summary>
		public System.Windows.Forms.NumericUpDown strikeUpDownControl = new System.Windows.Forms.NumericUpDown();
		/// <summary>
		/// False while InitializeUpDownControls assigns ranges and values, and after a call that
		/// found no DataContext. While it is false the four ValueChanged handlers return at once,
		/// so programmatic assignments neither write back to the view model nor fire the action
		/// binders.
		/// </summary>
		private bool upDownControlDataInitialized = false;
        /// <summary>
        /// Width given to each of the four WindowsFormsHost elements, in WPF device-independent
        /// units.
        /// </summary>
        private const int UpDownControlWidth = 70;

        /// <summary>
        /// Requested-price spinner, hosted in RequestedPriceWinFormHost and kept in step with the
        /// view model's RequestedPrice* properties.
        /// </summary>
        public System.Windows.Forms.NumericUpDown priceLimitUpDownControl = new System.Windows.Forms.NumericUpDown();
		/// <summary>
		/// Created in the constructor with MethodName OnStrikeValueChanged. It is fired by hand
		/// through InvokeMethod, both from strikeUpDownControl_ValueChanged and from
		/// OptionsExpiriesComboBox_KeyUp.
		/// </summary>
		private DataContextMethodViewActionBinder strikeValueChangedBinder = null;
		/// <summary>
		/// Fired from priceLimitUpDownControl_ValueChanged, with MethodName
		/// OnRequestedPriceChanged.
		/// </summary>
		private DataContextMethodViewActionBinder priceLimitValueChangedBinder = null;

		/// <summary>
		/// Contingent stop spinner, hosted in StopPriceWinformHost and driven by the
		/// RequestedContingentStop* properties.
		/// </summary>
		private readonly System.Windows.Forms.NumericUpDown priceContStopUpDownControl = new System.Windows.Forms.NumericUpDown();
        
        /// <summary>
        /// Contingent limit spinner, hosted in LimitPriceWinformHost and driven by the
        /// RequestedContingentLimit* properties.
        /// </summary>
        private readonly System.Windows.Forms.NumericUpDown priceContLimitUpDownControl = new System.Windows.Forms.NumericUpDown();
        /// <summary>
        /// Fired from priceContStopUpDownControl_ValueChanged with MethodName
        /// OnRequestedContingentStopChanged. The next binder does the same for the contingent limit
        /// with OnRequestedContingentLimitChanged.
        /// </summary>
        private DataContextMethodViewActionBinder priceContStopValueChangedBinder = null;
		private DataContextMethodViewActionBinder priceContLimitValueChangedBinder = null;


        /// <summary>
        /// WinForms tooltip provider. Only the strike spinner gets text, which UpdateUpDownControls
        /// sets from OptionStrikeToolTipText.
        /// </summary>
        private readonly System.Windows.Forms.ToolTip toolTip = new System.Windows.Forms.ToolTip();
        
        //Constructor
        public OptionsTicketTabItemControl()
        {
            // Must run first: the host, combo box and button fields used below are assigned in
            // IComponentConnector.Connect while the component loads, and are null before that.
            InitializeComponent();


			// The per-view-model setup is done in this handler, so nothing is loaded into the
			// spinners until a DataContext is set or changed.
			DataContextChanged += new DependencyPropertyChangedEventHandler(OptionsTicketTabItemControl_DataContextChanged);

			// Each spinner follows the same pattern. It gets AutoSize, a KeyDown handler that
			// hands Tab focus back to WPF, and a ValueChanged handler that writes to the view
			// model. It then becomes its host's Child, and the host gets the fixed width.
			strikeUpDownControl.AutoSize = true;
            strikeUpDownControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.strikeUpDownControl_KeyDown);
            strikeUpDownControl.ValueChanged += new EventHandler(strikeUpDownControl_ValueChanged);
            OptionsStrikeWinFormHost.Child = strikeUpDownControl;
            OptionsStrikeWinFormHost.Width = UpDownControlWidth;

            priceLimitUpDownControl.AutoSize = true;
            priceLimitUpDownControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.priceLimitUpDownControl_KeyDown);
            priceLimitUpDownControl.ValueChanged += new EventHandler(priceLimitUpDownControl_ValueChanged);
            RequestedPriceWinFormHost.Child = priceLimitUpDownControl;
            RequestedPriceWinFormHost.Width = UpDownControlWidth;

            priceContStopUpDownControl.AutoSize = true;
            priceContStopUpDownControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.priceContStopUpDownControl_KeyDown);
            priceContStopUpDownControl.ValueChanged += new EventHandler(priceContStopUpDownControl_ValueChanged);
            StopPriceWinformHost.Child = priceContStopUpDownControl;
            StopPriceWinformHost.Width = UpDownControlWidth;

            priceContLimitUpDownControl.AutoSize = true;
            priceContLimitUpDownControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.priceContLimitUpDownControl_KeyDown);
            priceContLimitUpDownControl.ValueChanged += new EventHandler(priceContLimitUpDownControl_ValueChanged);
            LimitPriceWinformHost.Child = priceContLimitUpDownControl;
            LimitPriceWinformHost.Width = UpDownControlWidth;

			/******************************************************************/
			// Controls used to trigger a data context method completion

			// Options Order Type Controller selection Changed Binder
			{
				// Each block below hangs a System.Windows.Interactivity EventTrigger on one WPF
				// control, named by its event as a string. When that event fires, the trigger runs
				// its DataContextMethodViewActionBinder action, which carries the MethodName set
				// here.
				EventTrigger eventTrigger = new EventTrigger("SelectionChanged");
				DataContextMethodViewActionBinder actionBinder = new DataContextMethodViewActionBinder();
				actionBinder.MethodName = "OnOrderTypeSelectionChanged";
				eventTrigger.Actions.Add(actionBinder);
				Interaction.GetTriggers(OptionsOrderTypeComboBox).Add(eventTrigger);
			}

			// Options Lot Size Controller selection Changed Binder
			{
				// Listens for a TextChanged event on the LotsComboBox, not for SelectionChanged as
				// the other combo boxes here do.
				EventTrigger eventTrigger = new EventTrigger("TextChanged");
				DataContextMethodViewActionBinder actionBinder = new DataContextMethodViewActionBinder();
				actionBinder.MethodName = "OnLotSizeChanged";
				eventTrigger.Actions.Add(actionBinder);
				Interaction.GetTriggers(OptionsLotSizeComboBox).Add(eventTrigger);
			}

			// Options Order Type Extension Controller selection Changed Binder
			{
				EventTrigger eventTrigger = new EventTrigger("SelectionChanged");
				DataContextMethodViewActionBinder actionBinder = new DataContextMethodViewActionBinder();
				actionBinder.MethodName = "OnOrderTypeExtSelectionChanged";
				eventTrigger.Actions.Add(actionBinder);
				Interaction.GetTriggers(OptionsOrderTypeExtComboBox).Add(eventTrigger);
			}

			// Options Expiries Controller selection Changed Binder
			{
				// The expiries combo box also has SelectionChanged and KeyUp handlers connected in
				// IComponentConnector.Connect. A selection change therefore reaches both
				// OptionsExpiriesComboBox_SelectionChanged and this trigger's binder.
				EventTrigger eventTrigger = new EventTrigger("SelectionChanged");
				DataContextMethodViewActionBinder actionBinder = new DataContextMethodViewActionBinder();
				actionBinder.MethodName = "OnOptionsExpiriesSelectionChanged";
				eventTrigger.Actions.Add(actionBinder);
				Interaction.GetTriggers(OptionsExpiriesComboBox).Add(eventTrigger);
			}

			// Options Call Radio Button Changed Binder
			{
				// The call and put binders react to Click. A click on a radio button that is
				// already checked still raises Click, so it fires the binder again.
				EventTrigger eventTrigger = new EventTrigger("Click");
				DataContextMethodViewActionBinder actionBinder = new DataContextMethodViewActionBinder();
				actionBinder.MethodName = "OnCallRadioButtonClick";
				eventTrigger.Actions.Add(actionBinder);
				Interaction.GetTriggers(OptionsCallRadioButton).Add(eventTrigger);
			}

			// Options Put Radio Button Changed Binder
			{
				EventTrigger eventTrigger = new EventTrigger("Click");
				DataContextMethodViewActionBinder actionBinder = new DataContextMethodViewActionBinder();
				actionBinder.MethodName = "OnPutRadioButtonClick";
				eventTrigger.Actions.Add(actionBinder);
				Interaction.GetTriggers(OptionsPutRadioButton).Add(eventTrigger);
			}

			// Contingent Expander Expanded Binder, event fires when it got clicked
			{
				// The Expanded and Collapsed triggers go into the same trigger collection on
				// ContingentExpander, so the view model gets one call for each change of state.
				EventTrigger eventTrigger = new EventTrigger("Expanded");
				DataContextMethodViewActionBinder actionBinder = new DataContextMethodViewActionBinder();
				actionBinder.MethodName = "OnContingentExpanderExpanded";
				eventTrigger.Actions.Add(actionBinder);
				Interaction.GetTriggers(ContingentExpander).Add(eventTrigger);
			}
			// Contingent Expander Collapsed Binder, event fires when it got clicked
			{
				EventTrigger eventTrigger = new EventTrigger("Collapsed");
				DataContextMethodViewActionBinder actionBinder = new DataContextMethodViewActionBinder();
				actionBinder.MethodName = "OnContingentExpanderCollapsed";
				eventTrigger.Actions.Add(actionBinder);
				Interaction.GetTriggers(ContingentExpander).Add(eventTrigger);
			}

			// These four binders have no trigger. Attach(this) ties each one to this control, and
			// because the spinners raise WinForms events, the ValueChanged handlers relay those
			// events by calling InvokeMethod themselves.
			strikeValueChangedBinder = new DataContextMethodViewActionBinder();
			strikeValueChangedBinder.Attach(this);
			strikeValueChangedBinder.MethodName = "OnStrikeValueChanged";

			priceLimitValueChangedBinder = new DataContextMethodViewActionBinder();
			priceLimitValueChangedBinder.Attach(this);
			priceLimitValueChangedBinder.MethodName = "OnRequestedPriceChanged";

			priceContStopValueChangedBinder = new DataContextMethodViewActionBinder();
			priceContStopValueChangedBinder.Attach(this);
			priceContStopValueChangedBinder.MethodName = "OnRequestedContingentStopChanged";

			priceContLimitValueChangedBinder = new DataContextMethodViewActionBinder();
			priceContLimitValueChangedBinder.Attach(this);
			priceContLimitValueChangedBinder.MethodName = "OnRequestedContingentLimitChanged";
		}

        /// <summary>
        /// Hands Tab navigation from the hosted WinForms spinner back to WPF: MoveFocus on
        /// LimitPriceWinformHost asks WPF to move to the previous or next element. ModifierKeys
        /// must be exactly Shift. Ctrl+Shift+Tab fails the first test and falls into the Tab
        /// branch, so it moves forward.
        /// </summary>
        private void priceContLimitUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if ((System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Shift && e.KeyCode == System.Windows.Forms.Keys.Tab))
            {
                LimitPriceWinformHost.MoveFocus(new System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Previous));
            }
            else if (e.KeyCode == System.Windows.Forms.Keys.Tab)
            {
                LimitPriceWinformHost.MoveFocus(new System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next));
            }
        }

        /// <summary>
        /// Maps TicketViewStyle's WPF label style and weight to a GDI+ FontStyle for the spinners.
        /// Only an exact FontWeights.Bold counts as bold, so SemiBold gives Regular. Oblique is
        /// neither Italic nor Normal, so it gives Regular whatever the weight. Example: Italic with
        /// Bold gives Bold | Italic, and Normal with Bold gives Bold.
        /// </summary>
        private System.Drawing.FontStyle GetDrawingFontStyle()
		{
			if (ViewModels.TicketViewStyle.Instance.LabelFontStyle.Equals(System.Windows.FontStyles.Italic))
			{
				if (ViewModels.TicketViewStyle.Instance.LabelFontWeight.Equals(System.Windows.FontWeights.Bold))
				{
					return System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic;
				}
				else
				{
					return System.Drawing.FontStyle.Italic;
				}
			}
			else if (ViewModels.TicketViewStyle.Instance.LabelFontStyle.Equals(System.Windows.FontStyles.Normal))
			{
				if (ViewModels.TicketViewStyle.Instance.LabelFontWeight.Equals(System.Windows.FontWeights.Bold))
				{
					return System.Drawing.FontStyle.Bold;
				}
				else
				{
					return System.Drawing.FontStyle.Regular;
				}
			}
			else
			{
				return System.Drawing.FontStyle.Regular;
			}
		}

		/// <summary>
		/// Copies the four 8-bit channels unchanged from a WPF Color into a System.Drawing.Color,
		/// for use as a WinForms ForeColor. For example, A 255, R 0, G 128, B 0 maps to the same
		/// ARGB values.
		/// </summary>
		private System.Drawing.Color GetDrawingColor(System.Windows.Media.Color foreColor)
		{
			return System.Drawing.Color.FromArgb(foreColor.A, foreColor.R, foreColor.G, foreColor.B);
		}

        /// <summary>
        /// Same Tab and Shift+Tab handover as priceContLimitUpDownControl_KeyDown, moving focus
        /// around StopPriceWinformHost.
        /// </summary>
        private void priceContStopUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if ((System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Shift && e.KeyCode == System.Windows.Forms.Keys.Tab))
            {
                StopPriceWinformHost.MoveFocus(new System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Previous));
            }
            else if (e.KeyCode == System.Windows.Forms.Keys.Tab)
            {
                StopPriceWinformHost.MoveFocus(new System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next));
            }
        }
        
		/// <summary>
		/// Same handover, moving focus around RequestedPriceWinFormHost.
		/// </summary>
		private void priceLimitUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if ((System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Shift && e.KeyCode == System.Windows.Forms.Keys.Tab))
            {
                RequestedPriceWinFormHost.MoveFocus(new System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Previous));
            }
            else if (e.KeyCode == System.Windows.Forms.Keys.Tab)
            {
                RequestedPriceWinFormHost.MoveFocus(new System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next));
            }
        }

        /// <summary>
        /// Same handover, moving focus around OptionsStrikeWinFormHost.
        /// </summary>
        private void strikeUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if ((System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Shift && e.KeyCode == System.Windows.Forms.Keys.Tab))
            {
                OptionsStrikeWinFormHost.MoveFocus(new System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Previous));
        
					
            }
            else if (e.KeyCode == System.Windows.Forms.Keys.Tab)
            {
                OptionsStrikeWinFormHost.MoveFocus(new System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next));
        
            }
        }

        /// <summary>
        /// Parameterless delegate, so that Dispatcher.Invoke can run InitializeUpDownControls on
        /// the control's dispatcher thread.
        /// </summary>
        private delegate void InitializeControlsDelegate();
        /// <summary>
        /// Loads all four spinners from the current view model in one pass, then subscribes this
        /// control to the view model and to TicketViewStyle. For each spinner it sets Increment,
        /// DecimalPlaces and the range, clamps the view-model value into that range, and only then
        /// assigns Value. NumericUpDown throws ArgumentOutOfRangeException when Value is set
        /// outside Minimum..Maximum. Example: with range 10..50 and OptionsStrike 55, OptionsStrike
        /// is set to 50 and then Value becomes 50.
        /// </summary>
        private void InitializeUpDownControls()
        {
            // Scratch value. Each block assigns it from the view model before comparing, so this
            // starting value is never read.
            decimal dcmTempValue = new decimal(0x0,0x0,0x0,false,1);
            // Switched off before any assignment. The ValueChanged events raised below, including
            // those from NumericUpDown clamping Value when Minimum or Maximum move past it, are
            // then ignored by the handlers.
            upDownControlDataInitialized = false;

		    // Font family and style come from TicketViewStyle, while the point size stays whatever
		    // the spinner already had. Font and colour are applied even when the DataContext check
		    // below returns early.
		    strikeUpDownControl.Font = new System.Drawing.Font(ViewModels.TicketViewStyle.Instance.LabelFontFamily.Source
																, strikeUpDownControl.Font.Size
																, GetDrawingFontStyle());

			strikeUpDownControl.ForeColor = GetDrawingColor(ViewModels.TicketViewStyle.Instance.LabelForegroundColor);

            // With no view model the control is being let go, so the shared style must not keep it.
            if (this.DataContext == null)
            {
                ViewModels.TicketViewStyle.Instance.PropertyChanged -= new System.ComponentModel.PropertyChangedEventHandler(TicketViewStyle_PropertyChanged);
                return;
            }

            // Precondition: every view-model read below casts DataContext directly to
            // OrderTicketOptionsTabViewModel, so any other DataContext type throws
            // InvalidCastException.
            strikeUpDownControl.DecimalPlaces = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrikeDecimalPlaces;
            strikeUpDownControl.Increment = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrikeIncrement;

            // Here Minimum is set before Maximum, and the price spinners do the reverse.
            // NumericUpDown moves the other bound when the two cross, so either order ends at the
            // new range as long as the new Minimum does not exceed the new Maximum. Example: going
            // from old 0..10 to new 20..30, Minimum 20 lifts Maximum to 20, then Maximum becomes
            // 30.
            strikeUpDownControl.Minimum = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrikeMinimum;
            strikeUpDownControl.Maximum = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrikeMaximum;
            
            // Validate the InputValue
            dcmTempValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrike;
            // The clamp writes to the view model, not to the spinner, so both end with the same
            // in-range value before Value is assigned below.
            if (dcmTempValue < strikeUpDownControl.Minimum)
            {
                ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrike = strikeUpDownControl.Minimum;
            }
            else if (dcmTempValue > strikeUpDownControl.Maximum)
            {
                ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrike = strikeUpDownControl.Maximum;
            }

            // Value is taken from the view model after the clamp. The ValueChanged this raises is
            // ignored because the flag is still false.
            strikeUpDownControl.Value = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrike;

            // The other spinners reuse the strike spinner's Font object and colour, which is why
            // strike is styled first.
            priceLimitUpDownControl.Font = strikeUpDownControl.Font;
		    priceLimitUpDownControl.ForeColor = strikeUpDownControl.ForeColor;

            // The price range is set Maximum first, then Minimum. The bound-order note on the
            // strike range applies here too.
            priceLimitUpDownControl.Increment = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPriceIncrement;
            priceLimitUpDownControl.DecimalPlaces = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPriceDecimalPlaces;

            priceLimitUpDownControl.Maximum = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPriceMaximum;
            priceLimitUpDownControl.Minimum = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPriceMinimum;

            // Validate the InputValue
            dcmTempValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPrice;
            // Same clamp as for strike, applied to RequestedPrice.
            if (dcmTempValue < priceLimitUpDownControl.Minimum)
            {
                ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPrice = priceLimitUpDownControl.Minimum;
            }
            else if (dcmTempValue > priceLimitUpDownControl.Maximum)
            {
                ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPrice = priceLimitUpDownControl.Maximum;
            }


            priceLimitUpDownControl.Value = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPrice;

            // The contingent stop block repeats the price pattern against the
            // RequestedContingentStop* properties.
            priceContStopUpDownControl.Font = strikeUpDownControl.Font;
		    priceContStopUpDownControl.ForeColor = strikeUpDownControl.ForeColor;

            priceContStopUpDownControl.Increment = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStopIncrement;
            priceContStopUpDownControl.DecimalPlaces = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStopDecimalPlaces;

            priceContStopUpDownControl.Maximum = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStopMaximum;
            priceContStopUpDownControl.Minimum = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStopMinimum;

            // Validate the InputValue
            dcmTempValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStop;
            if (dcmTempValue < priceContStopUpDownControl.Minimum)
            {
                ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStop = priceContStopUpDownControl.Minimum;
            }
            else if (dcmTempValue > priceContStopUpDownControl.Maximum)
            {
                ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStop = priceContStopUpDownControl.Maximum;
            }

            priceContStopUpDownControl.Value = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStop;
			
			// The contingent limit block repeats it against the RequestedContingentLimit*
			// properties.
			priceContLimitUpDownControl.Font = strikeUpDownControl.Font;
		    priceContLimitUpDownControl.ForeColor = strikeUpDownControl.ForeColor;

            priceContLimitUpDownControl.Increment = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimitIncrement;
            priceContLimitUpDownControl.DecimalPlaces = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimitDecimalPlaces;

            priceContLimitUpDownControl.Maximum = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimitMaximum;
            priceContLimitUpDownControl.Minimum = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimitMinimum;

			// Validate the InputValue
			dcmTempValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimit;
			if (dcmTempValue < priceContLimitUpDownControl.Minimum)
			{
				((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimit = priceContLimitUpDownControl.Minimum;
			}
			else if (dcmTempValue > priceContLimitUpDownControl.Maximum)
			{
				((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimit = priceContLimitUpDownControl.Maximum;
			}

			priceContLimitUpDownControl.Value = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimit;

            // Only from this point do user edits reach the view model. An exception from any
            // assignment above leaves the flag false, and the spinners then do not write back.
            upDownControlDataInitialized = true;

            // Each DataContext change leaves one handler on the view model and one on
            // TicketViewStyle.Instance; the old view model's is removed in DataContextChanged.
            if (this.DataContext != null)
            {
                ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(OptionsTicketTabItemControl_PropertyChanged);
            }

			// Removing before adding leaves at most one TicketViewStyle subscription from this
			// control. Removing an absent handler does nothing, and delegates with the same target
			// and method compare equal.
			ViewModels.TicketViewStyle.Instance.PropertyChanged -= new System.ComponentModel.PropertyChangedEventHandler(TicketViewStyle_PropertyChanged);
			ViewModels.TicketViewStyle.Instance.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(TicketViewStyle_PropertyChanged);
        }

		/// <summary>
		/// Copies the display text of the selected expiry into ExpiryText, then mirrors ExpiryText
		/// into DatePickerText. With no selection (index -1), ExpiryText keeps its previous text,
		/// and that text is still copied to DatePickerText.
		/// </summary>
		private void OptionsExpiriesComboBox_SelectionChanged(object sender, System.Windows.RoutedEventArgs e)
		{
			if (((OrderTicketOptionsTabViewModel)DataContext).OptionsExpirySelectedIndex >= 0)
			{
				((OrderTicketOptionsTabViewModel)DataContext).ExpiryText = ((OrderTicketOptionsTabViewModel)DataContext).OptionsExpiriesCollection[((OrderTicketOptionsTabViewModel)DataContext).OptionsExpirySelectedIndex].display;
            }

            ((OrderTicketOptionsTabViewModel)DataContext).DatePickerText = ((OrderTicketOptionsTabViewModel)DataContext).ExpiryText;
		}

        /// <summary>
        /// Runs on each key release in the expiries combo box. It repeats the selection copy, then
        /// lower-cases ExpiryText. If the text is at most six characters long and contains any of
        /// d, w, m, n or y, it fires the strike binder (OnStrikeValueChanged). Example: "3M"
        /// becomes "3m", which has length 2 and contains m, so the binder runs. "1234567" is too
        /// long, and "15" has none of the letters.
        /// </summary>
        private void OptionsExpiriesComboBox_KeyUp(object sender, RoutedEventArgs e)
        {
            if (((OrderTicketOptionsTabViewModel)DataContext).OptionsExpirySelectedIndex >= 0)
            {
                ((OrderTicketOptionsTabViewModel)DataContext).ExpiryText = ((OrderTicketOptionsTabViewModel)DataContext).OptionsExpiriesCollection[((OrderTicketOptionsTabViewModel)DataContext).OptionsExpirySelectedIndex].display;
            }

            ((OrderTicketOptionsTabViewModel)DataContext).DatePickerText = ((OrderTicketOptionsTabViewModel)DataContext).ExpiryText;
            string text = ((OrderTicketOptionsTabViewModel)DataContext).ExpiryText.ToLower();
            if (text.Length <= 6)
            {
                if (text.Contains("d") ||
                text.Contains("w") ||
                text.Contains("m") ||
                text.Contains("n") ||
                text.Contains("y"))
                {
                    strikeValueChangedBinder.InvokeMethod();
                }
            }

           
        }

        /// <summary>
        /// ParseDateTimeValue can fire with no date chosen; ExpiryText is then left as it was. The
        /// date is formatted with the pattern from the app string table.
        /// </summary>
        private void datePicker_SelectionChanged(object sender, RoutedEventArgs e)
        {
            if (!datePicker.SelectedDate.HasValue)
                return;

            ((OrderTicketOptionsTabViewModel)DataContext).ExpiryText = datePicker.SelectedDate.Value.ToString(Util.Strings.Instance.PTStrings.GetValue("other.format.option.sheet.date.pattern"));
        }

        

		/// <summary>
		/// Reacts only to TicketViewStyle's label font and foreground properties. A font change
		/// builds one new Font using the strike spinner's current size and gives the same object to
		/// the other three spinners. LabelForeground recolours all four, and other property names
		/// are ignored.
		/// </summary>
		private void TicketViewStyle_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			if ((e.PropertyName == "LabelFontFamily")
				|| (e.PropertyName == "LabelFontSize")
				|| (e.PropertyName == "LabelFontStyle")
				|| (e.PropertyName == "LabelFontWeight"))
			{
				strikeUpDownControl.Font = new System.Drawing.Font(ViewModels.TicketViewStyle.Instance.LabelFontFamily.Source
						, strikeUpDownControl.Font.Size
						, GetDrawingFontStyle());

			    priceLimitUpDownControl.Font = strikeUpDownControl.Font;
			    priceContStopUpDownControl.Font = strikeUpDownControl.Font;
				priceContLimitUpDownControl.Font = strikeUpDownControl.Font;
			}
			else if (e.PropertyName == "LabelForeground")
			{
				strikeUpDownControl.ForeColor = GetDrawingColor(ViewModels.TicketViewStyle.Instance.LabelForegroundColor);
				priceLimitUpDownControl.ForeColor = strikeUpDownControl.ForeColor;
				priceContStopUpDownControl.ForeColor = strikeUpDownControl.ForeColor;
				priceContLimitUpDownControl.ForeColor = strikeUpDownControl.ForeColor;
			}
		}

		/// <summary>
		/// Rebuilds the IsEnabled bindings of the quote control's two buttons against the new view
		/// model, using an explicit Source of e.NewValue rather than the inherited DataContext. It
		/// then removes this control's PropertyChanged handler from the old view model, reloads the
		/// spinners and refreshes the text-panel visibility.
		/// </summary>
		private void OptionsTicketTabItemControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
		{
			Binding btnSellIsEnabledBinding = new Binding("IsSellButtonEnabled");
			btnSellIsEnabledBinding.Source = e.NewValue;
	        
			// SetBinding replaces any binding already on IsEnabled, so each DataContext change
			// leaves only the binding to the newest view model.
			OptionsQuoteControl.sellButton.SetBinding(IsEnabledProperty, btnSellIsEnabledBinding);
	
			Binding btnBuyIsEnabledBinding = new Binding("IsBuyButtonEnabled");
			btnBuyIsEnabledBinding.Source = e.NewValue;
	        
			OptionsQuoteControl.buyButton.SetBinding(IsEnabledProperty, btnBuyIsEnabledBinding);

			var oldViewModel = e.OldValue as PTPresentation.ViewModels.OrderTicketOptionsTabViewModel;
			if (oldViewModel != null)
			{
				// A freshly created delegate is enough to unsubscribe, because it compares equal
				// to the one added. Without this step the old view model would keep calling into
				// this control.
				oldViewModel.PropertyChanged -= new System.ComponentModel.PropertyChangedEventHandler(OptionsTicketTabItemControl_PropertyChanged);
			}

			// Dispatcher.Invoke is synchronous, and on the dispatcher thread it runs the call
			// directly. The spinners are therefore loaded before UpdateMarginDataVisibility runs.
			Dispatcher.Invoke(new InitializeControlsDelegate(InitializeUpDownControls));
			
			UpdateMarginDataVisibility(); // Set the visibility of the message according to the settings
		}

		/// <summary>
		/// Shows the buy panels when only buying is enabled, shows the sell panels when only
		/// selling is enabled, and hides all four when neither is. When both are enabled, it hides
		/// all four only if the pointer is over none of the four buy and sell buttons. Without a
		/// view model it does nothing.
		/// </summary>
		private void UpdateMarginDataVisibility()
		{
			OrderTicketOptionsTabViewModel viewModel = DataContext as OrderTicketOptionsTabViewModel; // get our current viewmodel
			if (viewModel != null)
			{
				if (viewModel.IsBuyButtonEnabled == true && viewModel.IsSellButtonEnabled == false)
				{
					BuyTextPanelUp.Visibility = System.Windows.Visibility.Visible;
					BuyTextPanelDn.Visibility = System.Windows.Visibility.Visible;
					SellTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
					SellTextPanelDn.Visibility = System.Windows.Visibility.Hidden;
				}
				else if (viewModel.IsBuyButtonEnabled == false && viewModel.IsSellButtonEnabled == true)
				{
					SellTextPanelUp.Visibility = System.Windows.Visibility.Visible;
					SellTextPanelDn.Visibility = System.Windows.Visibility.Visible;
					BuyTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
					BuyTextPanelDn.Visibility = System.Windows.Visibility.Hidden;
				}
				else if (viewModel.IsBuyButtonEnabled == true && viewModel.IsSellButtonEnabled == true)
				{
					// The IsMouseOver checks keep a panel that a hover handler has shown, if the
					// enable state changes while the pointer rests on a button.
					if (OptionsBuyButton.IsMouseOver == false && OptionsSellButton.IsMouseOver == false
						&& OptionsQuoteControl.buyButton.IsMouseOver == false && OptionsQuoteControl.sellButton.IsMouseOver == false)
					{
						SellTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
						SellTextPanelDn.Visibility = System.Windows.Visibility.Hidden;
						BuyTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
						BuyTextPanelDn.Visibility = System.Windows.Visibility.Hidden;
					}
				}
				else 
				{
					SellTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
					SellTextPanelDn.Visibility = System.Windows.Visibility.Hidden;
					BuyTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
					BuyTextPanelDn.Visibility = System.Windows.Visibility.Hidden;
				}
			}
		}

        /// <summary>
        /// Delegate taking the PropertyChanged arguments. It marshals UpdateUpDownControls and
        /// UpdateExpiryComboBox through Control.Invoke or Dispatcher.Invoke.
        /// </summary>
        private delegate void UpdateControlsDelegate(System.ComponentModel.PropertyChangedEventArgs e);
        /// <summary>
        /// Copies one changed view-model property into the matching spinner, chosen by property
        /// name. Each branch compares first and assigns only when the values differ. If a
        /// write-back raises PropertyChanged again, the repeat call finds equal values and stops.
        /// After a Maximum, Minimum or DecimalPlaces change, the spinner's Value is pushed back
        /// into the view model; after an Increment change it is not.
        /// </summary>
        private void UpdateUpDownControls(System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName.Equals("OptionsStrike", StringComparison.InvariantCulture))
            {
                decimal dcmTempValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrike;
                if (strikeUpDownControl.Value != dcmTempValue)
                {
                    strikeUpDownControl.Value = dcmTempValue;
                }
            }
            else if (e.PropertyName.Equals("OptionsStrikeMaximum", StringComparison.InvariantCulture))
            {
                decimal dcmNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrikeMaximum;
                if (strikeUpDownControl.Maximum != dcmNewValue)
                {
                    // Lowering Maximum below Value makes NumericUpDown clamp Value, and the
                    // write-back passes that value to the view model. Example: with Value 90 and a
                    // new Maximum of 80, Value becomes 80 and OptionsStrike is set to 80. Once
                    // initialized, the clamp also runs strikeUpDownControl_ValueChanged and its
                    // binder.
                    strikeUpDownControl.Maximum = dcmNewValue;
                    ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrike = strikeUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("OptionsStrikeMinimum", StringComparison.InvariantCulture))
            {
                decimal dcmNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrikeMinimum;
                if (strikeUpDownControl.Minimum != dcmNewValue)
                {
                    // Raising Minimum above Value clamps the other way. For example, Value 20 with
                    // a new Minimum of 25 gives 25.
                    strikeUpDownControl.Minimum = dcmNewValue;
                    ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrike = strikeUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("OptionsStrikeIncrement", StringComparison.InvariantCulture))
            {
                decimal dcmNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrikeIncrement;
                if (strikeUpDownControl.Increment != dcmNewValue)
                {
                    strikeUpDownControl.Increment = dcmNewValue;
                }
            }
            else if (e.PropertyName.Equals("OptionsStrikeDecimalPlaces", StringComparison.InvariantCulture))
            {
                int intNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrikeDecimalPlaces;
                if (strikeUpDownControl.DecimalPlaces != intNewValue)
                {
                    strikeUpDownControl.DecimalPlaces = intNewValue;
                    ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrike = strikeUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("OptionStrikeToolTipText", StringComparison.InvariantCulture))
            {
                // The tooltip text is compared using invariant-culture rules. It is set only when
                // no text is present yet or the new text differs.
                string newText = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionStrikeToolTipText;
                string currentText = toolTip.GetToolTip(strikeUpDownControl);
                if ((currentText == null) || !currentText.Equals(newText, StringComparison.InvariantCulture))
                {
                    toolTip.SetToolTip(strikeUpDownControl, newText);
                }
            }
            else if (e.PropertyName.Equals("RequestedPrice", StringComparison.InvariantCulture))
            {
                // The requested-price, contingent stop and contingent limit branches below follow
                // the same pattern as strike, each against its own spinner.
                decimal dcmTempValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPrice;
                if (priceLimitUpDownControl.Value != dcmTempValue)
                {
                    priceLimitUpDownControl.Value = dcmTempValue;
                }
            }
            else if (e.PropertyName.Equals("RequestedPriceMaximum", StringComparison.InvariantCulture))
            {
                decimal dcmNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPriceMaximum;
                if (priceLimitUpDownControl.Maximum != dcmNewValue)
                {
                    priceLimitUpDownControl.Maximum = dcmNewValue;
                    ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPrice = priceLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedPriceMinimum", StringComparison.InvariantCulture))
            {
                decimal dcmNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPriceMinimum;
                if (priceLimitUpDownControl.Minimum != dcmNewValue)
                {
                    priceLimitUpDownControl.Minimum = dcmNewValue;
                    ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPrice = priceLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedPriceIncrement", StringComparison.InvariantCulture))
            {
                decimal dcmNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPriceIncrement;
                if (priceLimitUpDownControl.Increment != dcmNewValue)
                {
                    priceLimitUpDownControl.Increment = dcmNewValue;
                }
            }
            else if (e.PropertyName.Equals("RequestedPriceDecimalPlaces", StringComparison.InvariantCulture))
            {
                int intNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPriceDecimalPlaces;
                if (priceLimitUpDownControl.DecimalPlaces != intNewValue)
                {
                    priceLimitUpDownControl.DecimalPlaces = intNewValue;
                    ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPrice = priceLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentStop", StringComparison.InvariantCulture))
            {
                decimal dcmTempValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStop;
                if (priceContStopUpDownControl.Value != dcmTempValue)
                {
                    priceContStopUpDownControl.Value = dcmTempValue;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentStopMaximum", StringComparison.InvariantCulture))
            {
                decimal dcmNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStopMaximum;
                if (priceContStopUpDownControl.Maximum != dcmNewValue)
                {
                    priceContStopUpDownControl.Maximum = dcmNewValue;
                    ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStop = priceContStopUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentStopMinimum", StringComparison.InvariantCulture))
            {
                decimal dcmNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStopMinimum;
                if (priceContStopUpDownControl.Minimum != dcmNewValue)
                {
                    priceContStopUpDownControl.Minimum = dcmNewValue;
                    ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStop = priceContStopUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentStopIncrement", StringComparison.InvariantCulture))
            {
                decimal dcmNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStopIncrement;
                if (priceContStopUpDownControl.Increment != dcmNewValue)
                {
                    priceContStopUpDownControl.Increment = dcmNewValue;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentStopDecimalPlaces", StringComparison.InvariantCulture))
            {
                int intNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStopDecimalPlaces;
                if (priceContStopUpDownControl.DecimalPlaces != intNewValue)
                {
                    priceContStopUpDownControl.DecimalPlaces = intNewValue;
                    ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStop = priceContStopUpDownControl.Value;
                }
            }
			else if (e.PropertyName.Equals("RequestedContingentLimit", StringComparison.InvariantCulture))
			{
				decimal dcmTempValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimit;
				if (priceContLimitUpDownControl.Value != dcmTempValue)
				{
					priceContLimitUpDownControl.Value = dcmTempValue;
				}
			}
			else if (e.PropertyName.Equals("RequestedContingentLimitMaximum", StringComparison.InvariantCulture))
			{
				decimal dcmNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimitMaximum;
				if (priceContLimitUpDownControl.Maximum != dcmNewValue)
				{
					priceContLimitUpDownControl.Maximum = dcmNewValue;
					((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimit = priceContLimitUpDownControl.Value;
				}
			}
			else if (e.PropertyName.Equals("RequestedContingentLimitMinimum", StringComparison.InvariantCulture))
			{
				decimal dcmNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimitMinimum;
				if (priceContLimitUpDownControl.Minimum != dcmNewValue)
				{
					priceContLimitUpDownControl.Minimum = dcmNewValue;
					((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimit = priceContLimitUpDownControl.Value;
				}
			}
			else if (e.PropertyName.Equals("RequestedContingentLimitIncrement", StringComparison.InvariantCulture))
			{
				decimal dcmNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimitIncrement;
				if (priceContLimitUpDownControl.Increment != dcmNewValue)
				{
					priceContLimitUpDownControl.Increment = dcmNewValue;
				}
			}
			else if (e.PropertyName.Equals("RequestedContingentLimitDecimalPlaces", StringComparison.InvariantCulture))
			{
				int intNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimitDecimalPlaces;
				if (priceContLimitUpDownControl.DecimalPlaces != intNewValue)
				{
					priceContLimitUpDownControl.DecimalPlaces = intNewValue;
					((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimit = priceContLimitUpDownControl.Value;
				}
			}
        }

        /// <summary>
        /// Applies one of three view-model settings, to the expiries combo box or to the date
        /// picker, each only when it differs from the control's current value. The PropertyChanged
        /// handler calls it directly or through the WPF Dispatcher, and other property names do
        /// nothing here.
        /// </summary>
        private void UpdateExpiryComboBox(System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName.Equals("OptionsExpiriesIsReadOnly", StringComparison.InvariantCulture))
            {
                bool boolNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsExpiriesIsReadOnly;
                if (OptionsExpiriesComboBox.IsReadOnly != boolNewValue)
                {
                    OptionsExpiriesComboBox.IsReadOnly = boolNewValue;
                }
            }
            else if (e.PropertyName.Equals("OptionsExpiriesIsEditable", StringComparison.InvariantCulture))
            {
                bool boolNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsExpiriesIsEditable;
                if (OptionsExpiriesComboBox.IsEditable != boolNewValue)
                {
                    OptionsExpiriesComboBox.IsEditable = boolNewValue;
                }
            }
            else if (e.PropertyName.Equals("OptionsDatePickerVisibility", StringComparison.InvariantCulture))
            {
                Visibility visNewValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsDatePickerVisibility;
                if (datePicker.Visibility != visNewValue)
                {
                    datePicker.Visibility = visNewValue;
                }
            }
         }

		/// <summary>
		/// Runs on whichever thread raised the view model's PropertyChanged. Enable-state changes
		/// refresh the text panels directly on that thread. Spinner properties go through
		/// Control.InvokeRequired and Invoke to the thread that owns the spinner. Combo box and
		/// date picker properties go through Dispatcher.CheckAccess and Invoke. Names not listed
		/// are ignored.
		/// </summary>
		private void OptionsTicketTabItemControl_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName.Equals("IsSellButtonEnabled", StringComparison.InvariantCulture)
				|| e.PropertyName.Equals("IsBuyButtonEnabled", StringComparison.InvariantCulture))
			{
				UpdateMarginDataVisibility();
			}

			switch (e.PropertyName)
			{
				case "OptionsStrike":
				case "OptionsStrikeMaximum":
				case "OptionsStrikeMinimum":
				case "OptionsStrikeIncrement":
				case "OptionsStrikeDecimalPlaces":
				case "OptionStrikeToolTipText":
					// The spinner tested here only decides the thread; UpdateUpDownControls then
					// picks the branch by property name across all four spinners. Control.Invoke
					// blocks until the update has finished.
					if (strikeUpDownControl.InvokeRequired)
                    {
                        strikeUpDownControl.Invoke(new UpdateControlsDelegate(UpdateUpDownControls), e);
                    }
                    else
                    {
						UpdateUpDownControls(e);
                    }
					break;
				case "OptionsExpiriesIsReadOnly":
				case "OptionsExpiriesIsEditable":
                    if (OptionsExpiriesComboBox.Dispatcher.CheckAccess() == false)
                    {
                        OptionsExpiriesComboBox.Dispatcher.Invoke(new UpdateControlsDelegate(UpdateExpiryComboBox), e);
                    }
                    else
                    {
                        this.UpdateExpiryComboBox(e);
                    }
					break;
                case "OptionsDatePickerVisibility":
                    // Date picker visibility also goes through UpdateExpiryComboBox, which has its
                    // own branch for OptionsDatePickerVisibility.
                    if (datePicker.Dispatcher.CheckAccess() == false)
                    {
                        datePicker.Dispatcher.Invoke(new UpdateControlsDelegate(UpdateExpiryComboBox), e);
                    }
                    else
                    {
                        this.UpdateExpiryComboBox(e);
                    }
                    break;
                case "RequestedPrice":
				case "RequestedPriceMaximum":
				case "RequestedPriceMinimum":
				case "RequestedPriceIncrement":
				case "RequestedPriceDecimalPlaces":
                    if (priceLimitUpDownControl.InvokeRequired)
                    {
                        priceLimitUpDownControl.Invoke(new UpdateControlsDelegate(UpdateUpDownControls), e);
                    }
                    else
                    {
						UpdateUpDownControls(e);
                    }
					break;
				case "RequestedContingentStop":
				case "RequestedContingentStopMaximum":
				case "RequestedContingentStopMinimum":
				case "RequestedContingentStopIncrement":
				case "RequestedContingentStopDecimalPlaces":
                    if (priceContStopUpDownControl.InvokeRequired)
                    {
                        priceContStopUpDownControl.Invoke(new UpdateControlsDelegate(UpdateUpDownControls), e);
                    }
                    else
                    {
						UpdateUpDownControls(e);
                    }
					break;
				case "RequestedContingentLimit":
				case "RequestedContingentLimitMaximum":
				case "RequestedContingentLimitMinimum":
				case "RequestedContingentLimitIncrement":
				case "RequestedContingentLimitDecimalPlaces":
                    if (priceContLimitUpDownControl.InvokeRequired)
                    {
                        priceContLimitUpDownControl.Invoke(new UpdateControlsDelegate(UpdateUpDownControls), e);
                    }
                    else
                    {
						UpdateUpDownControls(e);
                    }
					break;

			}
		}

		/// <summary>
		/// Ignored until InitializeUpDownControls has finished. Writes the spinner's value to
		/// OptionsStrike only when the two differ, then fires the OnStrikeValueChanged binder in
		/// either case. This includes changes pushed in from the view model by
		/// UpdateUpDownControls. Example: with Increment 5, an up-arrow from 100 sets OptionsStrike
		/// to 105 and invokes the binder.
		/// </summary>
		private void strikeUpDownControl_ValueChanged(object sender, EventArgs e)
        {
            if (upDownControlDataInitialized == false) return;

            decimal dcmTempValue = ((OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrike;

            // When the new value came from the view model, the two are already equal, so this
            // check skips a redundant write.
            if (strikeUpDownControl.Value != dcmTempValue)
            {   ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).OptionsStrike = strikeUpDownControl.Value;
            }

			strikeValueChangedBinder.InvokeMethod();
		}

		/// <summary>
		/// Same pattern for RequestedPrice and the OnRequestedPriceChanged binder.
		/// </summary>
		private void priceLimitUpDownControl_ValueChanged(object sender, EventArgs e)
        {
            if (upDownControlDataInitialized == false) return;

            decimal dcmTempValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPrice;

            if (priceLimitUpDownControl.Value != dcmTempValue)
            {   ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedPrice = priceLimitUpDownControl.Value;
            }

			priceLimitValueChangedBinder.InvokeMethod();
		}

        /// <summary>
        /// Same pattern for RequestedContingentStop and OnRequestedContingentStopChanged.
        /// </summary>
        private void priceContStopUpDownControl_ValueChanged(object sender, EventArgs e)
        {
            if (upDownControlDataInitialized == false) return;

            decimal dcmTempValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStop;

            if (priceContStopUpDownControl.Value != dcmTempValue)
            {   ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentStop = priceContStopUpDownControl.Value;
            }

			priceContStopValueChangedBinder.InvokeMethod();
		}

        /// <summary>
        /// Same pattern for RequestedContingentLimit and OnRequestedContingentLimitChanged.
        /// </summary>
        private void priceContLimitUpDownControl_ValueChanged(object sender, EventArgs e)
		{
            if (upDownControlDataInitialized == false) return;

            decimal dcmTempValue = ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimit;

            if (priceContLimitUpDownControl.Value != dcmTempValue)
            {   ((PTPresentation.ViewModels.OrderTicketOptionsTabViewModel)this.DataContext).RequestedContingentLimit = priceContLimitUpDownControl.Value;
            }

			priceContLimitValueChangedBinder.InvokeMethod();
		}

		/// <summary>
		/// Hovering over a quote-control button, when both of its buy and sell buttons are enabled,
		/// shows the matching panels and hides the other pair. The button is identified by
		/// comparing its Command with OrderCommands.Buy or OrderCommands.Sell by reference. Any
		/// other command changes nothing.
		/// </summary>
		private void QuoteViewButton_MouseEnter(object sender, MouseEventArgs e)
		{
			if (OptionsQuoteControl.buyButton.IsEnabled == true && OptionsQuoteControl.sellButton.IsEnabled == true)
			{
				Button button = e.OriginalSource as Button;

				if (button.Command == OrderCommands.Buy)
				{
					BuyTextPanelUp.Visibility = System.Windows.Visibility.Visible;
					BuyTextPanelDn.Visibility = System.Windows.Visibility.Visible;

					SellTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
					SellTextPanelDn.Visibility = System.Windows.Visibility.Hidden;
				}
				else if (button.Command == OrderCommands.Sell)
				{
					SellTextPanelUp.Visibility = System.Windows.Visibility.Visible;
					SellTextPanelDn.Visibility = System.Windows.Visibility.Visible;

					BuyTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
					BuyTextPanelDn.Visibility = System.Windows.Visibility.Hidden;
				}
			}
		}

		/// <summary>
		/// Leaving a quote-control button hides all four panels, but only when both quote buttons
		/// are enabled. Otherwise the one-sided state set by UpdateMarginDataVisibility stays.
		/// </summary>
		private void QuoteViewButton_MouseLeave(object sender, MouseEventArgs e)
		{
			if (OptionsQuoteControl.buyButton.IsEnabled == true && OptionsQuoteControl.sellButton.IsEnabled == true)
			{
				SellTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
				SellTextPanelDn.Visibility = System.Windows.Visibility.Hidden;

				BuyTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
				BuyTextPanelDn.Visibility = System.Windows.Visibility.Hidden;
			}
		}
		/// <summary>
		/// Same hover rule for the ticket's own sell button, gated on OptionsBuyButton and
		/// OptionsSellButton rather than on the quote control's buttons.
		/// </summary>
		private void OptionsSellButton_MouseEnter(object sender, MouseEventArgs e)
		{
			if (OptionsBuyButton.IsEnabled == true && OptionsSellButton.IsEnabled == true)
			{
				SellTextPanelUp.Visibility = System.Windows.Visibility.Visible;
				SellTextPanelDn.Visibility = System.Windows.Visibility.Visible;

				BuyTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
				BuyTextPanelDn.Visibility = System.Windows.Visibility.Hidden;
			}
		}

		/// <summary>
		/// Leave handler shared by both of the ticket's own buttons. With both enabled, it hides
		/// all four panels.
		/// </summary>
		private void OptionsSellBuyButton_MouseLeave(object sender, MouseEventArgs e)
		{
			if (OptionsBuyButton.IsEnabled == true && OptionsSellButton.IsEnabled == true)
			{
				SellTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
				SellTextPanelDn.Visibility = System.Windows.Visibility.Hidden;

				BuyTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
				BuyTextPanelDn.Visibility = System.Windows.Visibility.Hidden;
			}
		}

		/// <summary>
		/// Buy counterpart of OptionsSellButton_MouseEnter: shows the buy panels and hides the sell
		/// panels when both ticket buttons are enabled.
		/// </summary>
		private void OptionsBuyButton_MouseEnter(object sender, MouseEventArgs e)
		{
			if (OptionsBuyButton.IsEnabled == true && OptionsSellButton.IsEnabled == true)
			{
				BuyTextPanelUp.Visibility = System.Windows.Visibility.Visible;
				BuyTextPanelDn.Visibility = System.Windows.Visibility.Visible;

				SellTextPanelUp.Visibility = System.Windows.Visibility.Hidden;
				SellTextPanelDn.Visibility = System.Windows.Visibility.Hidden;
			}
		}
	}
}
