/*
 * Hosts three WinForms NumericUpDown boxes (requested price, contingent stop and contingent limit)
 * inside WPF WindowsFormsHost elements, and keeps each box in two-way sync with an
 * OrderTicketCashTabViewModel data context. When the data context changes,
 * InitializeUpDownControls copies range, step, precision and value from the model into the boxes
 * and subscribes to the model's PropertyChanged. Model changes then flow through
 * CashTicketTabItemControl_PropertyChanged into UpdateUpDownControls, and box edits flow back
 * through the ValueChanged handlers, which also call a named method on the model. Font and colour
 * follow the shared TicketViewStyle instance. Buy and sell price panels are shown or hidden from
 * the model's button-enabled flags and from mouse hover over the quote buttons.
 */
#region

using PTPresentation.Commands;
using PTPresentation.Util;
using PTPresentation.ViewModels;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows;
using System.Windows.Forms.Integration;
using System.Windows.Input;
using System.Windows.Interactivity;
using FormsKeys = System.Windows.Forms.Keys;

#endregion

namespace PTPresentation.Controls
{
    /// <summary>
    ///     Interaction logic for CashTicketTabItemControl.xaml
    /// </summary>
    public partial class CashTicketTabItemControl
    {
        #region Fields / Properties

        /// <summary>
        /// The requested price box, shown in RequestedPriceWinFormHost. It is the style source the
        /// other two boxes copy their Font and ForeColor from.
        /// </summary>
        public System.Windows.Forms.NumericUpDown priceLimitUpDownControl = new System.Windows.Forms.NumericUpDown();
        private System.Windows.Forms.NumericUpDown priceContStopUpDownControl = new System.Windows.Forms.NumericUpDown();
        private System.Windows.Forms.NumericUpDown priceContLimitUpDownControl = new System.Windows.Forms.NumericUpDown();
        /// <summary>
        /// False while InitializeUpDownControls reconfigures the boxes, and before any non-null
        /// data context has been applied. While it is false, the ValueChanged handlers return at
        /// once. Range and value writes then cannot feed back into the model, and the handlers
        /// never cast a null data context.
        /// </summary>
        private bool upDownControlDataInitialized;
        /// <summary>
        /// Width given to each WindowsFormsHost, in WPF device-independent units.
        /// </summary>
        private const int UpDownControlWidth = 70;
        /// <summary>
        /// Dataval change Binder for methods and views
        /// </summary>
        private DataContextMethodViewActionBinder priceLimitValueChangedBinder;
        /// <summary>
        /// Dataval change Binder for methods and views
        /// </summary>
        private DataContextMethodViewActionBinder priceContStopValueChangedBinder;
        /// <summary>
        /// Dataval change Binder for methods and views
        /// </summary>
        private DataContextMethodViewActionBinder priceContLimitValueChangedBinder;
        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="CashTicketTabItemControl" /> class.
        /// </summary>
        public CashTicketTabItemControl()
        {
            // InitializeComponent must run first, because every host, combo box and expander used
            // below is created by it.
            this.InitializeComponent();
            // From here on, each data context change re-runs the box setup and rebinds the quote
            // buttons.
            this.DataContextChanged += this.CashTicketTabItemControl_DataContextChanged;

            // The ValueChanged handlers are wired at once but do nothing until
            // upDownControlDataInitialized is set true.
            this.priceLimitUpDownControl.AutoSize = true;
            this.priceLimitUpDownControl.KeyDown += this.priceLimitUpDownControl_KeyDown;
            this.priceLimitUpDownControl.ValueChanged += this.priceLimitUpDownControl_ValueChanged;

            // Placeholder range of 0 to 2,000,000,000, used until InitializeUpDownControls
            // replaces it with the model's range for this box.
            this.priceLimitUpDownControl.Maximum = 2000000000;
            this.priceLimitUpDownControl.Minimum = 0;

            // The host owns the WinForms box as its child, so the box takes part in WPF layout;
            // the fixed width keeps AutoSize from sizing the host.
            this.RequestedPriceWinFormHost.Child = this.priceLimitUpDownControl;
            this.RequestedPriceWinFormHost.Width = UpDownControlWidth;

            this.priceContStopUpDownControl.AutoSize = true;
            this.priceContStopUpDownControl.KeyDown += this.priceContStopUpDownControl_KeyDown;
            this.priceContStopUpDownControl.ValueChanged += this.priceContStopUpDownControl_ValueChanged;

            this.priceContStopUpDownControl.Maximum = 2000000000;
            this.priceContStopUpDownControl.Minimum = 0;

            this.StopPriceWinformHost.Child = this.priceContStopUpDownControl;
            this.StopPriceWinformHost.Width = UpDownControlWidth;

            this.priceContLimitUpDownControl.AutoSize = true;
            this.priceContLimitUpDownControl.KeyDown += this.priceContLimitUpDownControl_KeyDown;
            this.priceContLimitUpDownControl.ValueChanged += this.priceContLimitUpDownControl_ValueChanged;

            this.priceContLimitUpDownControl.Maximum = 2000000000;
            this.priceContLimitUpDownControl.Minimum = 0;

            this.LimitPriceWinformHost.Child = this.priceContLimitUpDownControl;
            this.LimitPriceWinformHost.Width = UpDownControlWidth;
         

            #region Create Event handlers for switching routines to get around binding problems (namely un-subscripting)
            
            // Each trigger below listens for a named routed event on one XAML element. Its action
            // then calls the method named in MethodName on whatever the data context is at that
            // moment, so no handler is tied to a specific view model instance.
            var orderTypeComboEventTrigger = new System.Windows.Interactivity.EventTrigger("SelectionChanged");

            // DataContextMethodViewActionBinder is a WPF TriggerAction which takes a method name and allows invoking that method on the current data context.
            var orderTypeComboMethodActionBinder = new DataContextMethodViewActionBinder()
            {
                MethodName = "OnOrderTypeSelectionChanged",
            };

            // Triggers become active only once added to the element's Interaction trigger
            // collection on the next line.
            orderTypeComboEventTrigger.Actions.Add(orderTypeComboMethodActionBinder);
            Interaction.GetTriggers(this.CashOrderTypeComboBox).Add(orderTypeComboEventTrigger);

            // TextChanged on the lot size combo box, so typing a lot size reaches the model as
            // well as picking one.
            var lotSizeEventTrigger = new System.Windows.Interactivity.EventTrigger("TextChanged");

            var lotSizeMethodActionBinder = new DataContextMethodViewActionBinder()
            {
                MethodName = "OnLotSizeChanged",
            };

            lotSizeEventTrigger.Actions.Add(lotSizeMethodActionBinder);
            Interaction.GetTriggers(this.CashLotSizeComboBox).Add(lotSizeEventTrigger);

            // Same pattern for the extended order type combo box.
            var orderTypeExtComboEventTrigger = new System.Windows.Interactivity.EventTrigger("SelectionChanged");

            var orderTypeExtComboMethodActionBinder = new DataContextMethodViewActionBinder()
            {
                MethodName = "OnOrderTypeExtSelectionChanged",
            };

            orderTypeExtComboEventTrigger.Actions.Add(orderTypeExtComboMethodActionBinder);
            Interaction.GetTriggers(this.CashOrderTypeExtComboBox).Add(orderTypeExtComboEventTrigger);

            // The expander gets two separate triggers, one for Expanded and one for Collapsed,
            // each calling its own model method.
            var contingentExpanderExpandedEventTrigger = new System.Windows.Interactivity.EventTrigger("Expanded");

            var contingentExpanderExpandedMethodActionBinder = new DataContextMethodViewActionBinder()
            {
                MethodName = "OnContingentExpanderExpanded"
            };

            contingentExpanderExpandedEventTrigger.Actions.Add(contingentExpanderExpandedMethodActionBinder);
            Interaction.GetTriggers(this.ContingentExpander).Add(contingentExpanderExpandedEventTrigger);

            var contingentExpanderCollapsedEventTrigger = new System.Windows.Interactivity.EventTrigger("Collapsed");

            var contingentExpanderCollapsedMethodActionBinder = new DataContextMethodViewActionBinder()
            {
                MethodName = "OnContingentExpanderCollapsed",
            };

            contingentExpanderCollapsedEventTrigger.Actions.Add(contingentExpanderCollapsedMethodActionBinder);
            Interaction.GetTriggers(this.ContingentExpander).Add(contingentExpanderCollapsedEventTrigger);
            #endregion

            // Create Action Binders with behaviors attached to link NumericUpDown controls with the view model
            this.priceLimitValueChangedBinder = new DataContextMethodViewActionBinder();
            // These three binders are attached to the control itself rather than to an event
            // trigger. They fire only when a ValueChanged handler calls InvokeMethod, because
            // WinForms events cannot drive a WPF trigger directly.
            this.priceLimitValueChangedBinder.Attach(this);
            this.priceLimitValueChangedBinder.MethodName = "OnRequestedPriceChanged";

            this.priceContStopValueChangedBinder = new DataContextMethodViewActionBinder();
            this.priceContStopValueChangedBinder.Attach(this);
            this.priceContStopValueChangedBinder.MethodName = "OnRequestedContingentStopChanged";

            this.priceContLimitValueChangedBinder = new DataContextMethodViewActionBinder();
            this.priceContLimitValueChangedBinder.Attach(this);
            this.priceContLimitValueChangedBinder.MethodName = "OnRequestedContingentLimitChanged";
        }

        #endregion

        #region Events / Event Handlers

        /// <summary>
        /// Tab inside a hosted WinForms box does not by itself reach WPF focus navigation. This
        /// handler asks the host to move WPF focus to the previous or next element.
        /// </summary>
        void priceContLimitUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e) 
        { 
            // Only Shift alone counts as going back. For example, Ctrl+Shift+Tab makes
            // ModifierKeys unequal to Shift, so it falls into the else branch and moves forward.
            if ((System.Windows.Forms.Control.ModifierKeys == FormsKeys.Shift) && e.KeyCode == (FormsKeys.Tab)) 
            { 
                // selects the previous widget in the list 
                LimitPriceWinformHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Previous)); 
            } 
            else if (e.KeyCode == (FormsKeys.Tab)) 
            { 
                // selects the next widget in the list 
                LimitPriceWinformHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next)); 
            } 
        } 

        /// <summary>
        /// Same Tab and Shift+Tab handling for the contingent stop box, moving focus from
        /// StopPriceWinformHost.
        /// </summary>
        void priceContStopUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e) 
        { 
            if ((System.Windows.Forms.Control.ModifierKeys == FormsKeys.Shift) && e.KeyCode == (FormsKeys.Tab)) 
            { 
                // selects the previous widget in the list 
                StopPriceWinformHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Previous)); 
            } 
            else if (e.KeyCode == (FormsKeys.Tab)) 
            { 
                // selects the next widget in the list 
                StopPriceWinformHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next)); 
            } 
        } 
        
        /// <summary>
        /// Same Tab and Shift+Tab handling for the requested price box, moving focus from
        /// RequestedPriceWinFormHost.
        /// </summary>
        void priceLimitUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e) 
        { 
            if ((System.Windows.Forms.Control.ModifierKeys == FormsKeys.Shift) && e.KeyCode == (FormsKeys.Tab)) 
            { 
                // selects the previous widget in the list 
                RequestedPriceWinFormHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Previous)); 
            } 
            else if (e.KeyCode == (FormsKeys.Tab)) 
            { 
                // selects the next widget in the list 
                RequestedPriceWinFormHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next)); 
            } 
        }

        #endregion

        #region Methods

        /// <summary>
        /// Maps the WPF label style and weight from TicketViewStyle onto a System.Drawing.FontStyle
        /// for the WinForms boxes. Italic with Bold gives Bold|Italic, Italic alone gives Italic,
        /// Normal with Bold gives Bold, and Normal alone gives Regular.
        /// </summary>
        private System.Drawing.FontStyle GetDrawingFontStyle()
        {
            // Weight counts as bold only when it equals FontWeights.Bold exactly. SemiBold or
            // ExtraBold therefore yield plain Italic or Regular.
            if (
                TicketViewStyle.Instance.LabelFontStyle.Equals(
                    System.Windows.FontStyles.Italic))
            {
                if (
                    TicketViewStyle.Instance.LabelFontWeight.Equals(
                        System.Windows.FontWeights.Bold))
                {
                    return System.Drawing.FontStyle.Bold
                          | System.Drawing.FontStyle.Italic;
                }
                return System.Drawing.FontStyle.Italic;
            }
            // Reached only when the style is not Italic.
            if (
                TicketViewStyle.Instance.LabelFontStyle.Equals(
                    System.Windows.FontStyles.Normal))
            {
                if (
                    TicketViewStyle.Instance.LabelFontWeight.Equals(
                        System.Windows.FontWeights.Bold))
                {
                    return System.Drawing.FontStyle.Bold;
                }
                return System.Drawing.FontStyle.Regular;
            }
            // Any other WPF style, such as Oblique, falls through to Regular and its weight is
            // ignored.
            return System.Drawing.FontStyle.Regular;
        }

        /// <summary>
        /// Copies the four channels one to one. For example, a WPF colour with A=255, R=0, G=128,
        /// B=0 becomes a System.Drawing colour with the same ARGB values.
        /// </summary>
        private System.Drawing.Color GetDrawingColor(System.Windows.Media.Color foreColor)
        {
            return System.Drawing.Color.FromArgb(
                foreColor.A,
                foreColor.R,
                foreColor.G,
                foreColor.B);
        }

        /// <summary>
        /// Pulls range, step, precision and value for all three boxes from the model. It runs on
        /// every data context change, and it returns before casting the data context to
        /// OrderTicketCashTabViewModel when the data context is null.
        /// </summary>
        private void InitializeUpDownControls()
        {
            // Scratch holder for each model value in turn, so it can be range-checked before it
            // reaches a box.
            decimal value = 0.0M;

            // Cleared first, so the Minimum, Maximum and Value writes below do not trigger the
            // ValueChanged handlers' writes back to the model. It stays false if the method
            // returns early for a null data context.
            this.upDownControlDataInitialized = false;
            // The new font keeps the requested price box's current point size and takes only the
            // family and style from TicketViewStyle.
            this.priceLimitUpDownControl.Font = new Font(
                TicketViewStyle.Instance.LabelFontFamily.Source,
                priceLimitUpDownControl.Font.Size,
                this.GetDrawingFontStyle());
            // Font and colour are applied even when there is no data context, before the null
            // check.
            this.priceLimitUpDownControl.ForeColor = this.GetDrawingColor(
                TicketViewStyle.Instance.LabelForegroundColor);
            // With no model the control is being let go, so the shared style must not keep it.
            if (this.DataContext == null)
            {
                TicketViewStyle.Instance.PropertyChanged -= this.TicketViewStyle_PropertyChanged;
                return;
            }
            // From here every cast assumes a non-null data context is an
            // OrderTicketCashTabViewModel. Any other type throws InvalidCastException.
            this.priceLimitUpDownControl.Increment = ((OrderTicketCashTabViewModel)this.DataContext).RequestedPriceIncrement;
            this.priceLimitUpDownControl.DecimalPlaces =
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedPriceDecimalPlaces;
            this.priceLimitUpDownControl.Maximum = ((OrderTicketCashTabViewModel)this.DataContext).RequestedPriceMaximum;
            this.priceLimitUpDownControl.Minimum = ((OrderTicketCashTabViewModel)this.DataContext).RequestedPriceMinimum;
            value = ((OrderTicketCashTabViewModel)this.DataContext).RequestedPrice;
            // The model value is clamped into the box's new range before it is assigned, because
            // NumericUpDown.Value throws ArgumentOutOfRangeException outside Minimum..Maximum. For
            // example, with a minimum of 1, a maximum of 100 and a model price of 0, the model is
            // first set to 1 and the box then shows 1.
            if (value < this.priceLimitUpDownControl.Minimum)
            {
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedPrice =
                    this.priceLimitUpDownControl.Minimum;
            }
            else if (value > this.priceLimitUpDownControl.Maximum)
            {
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedPrice =
                    this.priceLimitUpDownControl.Maximum;
            }
            // Read back from the model rather than from value, so the box shows the clamped figure
            // the model now holds.
            this.priceLimitUpDownControl.Value = ((OrderTicketCashTabViewModel)this.DataContext).RequestedPrice;

            // The stop and limit boxes share the requested price box's Font instance and colour
            // instead of building their own.
            this.priceContStopUpDownControl.Font = this.priceLimitUpDownControl.Font;
            this.priceContStopUpDownControl.ForeColor =
                this.priceLimitUpDownControl.ForeColor;
            this.priceContStopUpDownControl.Increment =
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStopIncrement;
            this.priceContStopUpDownControl.DecimalPlaces =
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStopDecimalPlaces;
            this.priceContStopUpDownControl.Maximum =
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStopMaximum;
            this.priceContStopUpDownControl.Minimum =
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStopMinimum;
            // Same clamp-then-assign order as the requested price, against the stop box's range.
            value = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStop;
            if (value < this.priceContStopUpDownControl.Minimum)
            {
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStop =
                    this.priceContStopUpDownControl.Minimum;
            }
            else if (value > this.priceContStopUpDownControl.Maximum)
            {
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStop =
                    this.priceContStopUpDownControl.Maximum;
            }
            this.priceContStopUpDownControl.Value = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStop;

            this.priceContLimitUpDownControl.Font = this.priceLimitUpDownControl.Font;
            this.priceContLimitUpDownControl.ForeColor =
                this.priceLimitUpDownControl.ForeColor;
            this.priceContLimitUpDownControl.Increment =
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimitIncrement;
            this.priceContLimitUpDownControl.DecimalPlaces =
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimitDecimalPlaces;
            this.priceContLimitUpDownControl.Maximum =
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimitMaximum;
            this.priceContLimitUpDownControl.Minimum =
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimitMinimum;
            // Same clamp-then-assign order as the requested price, against the limit box's range.
            value = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimit;
            if (value < this.priceContLimitUpDownControl.Minimum)
            {
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimit =
                    this.priceContLimitUpDownControl.Minimum;
            }
            else if (value > this.priceContLimitUpDownControl.Maximum)
            {
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimit =
                    this.priceContLimitUpDownControl.Maximum;
            }
            this.priceContLimitUpDownControl.Value = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimit;

            // Set only after all three boxes hold their final values, so edits from here on go to
            // the model.
            this.upDownControlDataInitialized = true;
            // Each call leaves one handler on the model and on the shared TicketViewStyle
            // instance.
            if (this.DataContext != null)
            {
                ((OrderTicketCashTabViewModel)this.DataContext).PropertyChanged +=
                    this.CashTicketTabItemControl_PropertyChanged;
            }

            // Removing first and then adding keeps exactly one TicketViewStyle subscription
            // however often this runs, since removing a handler that is not attached has no
            // effect.
            TicketViewStyle.Instance.PropertyChanged -=
                this.TicketViewStyle_PropertyChanged;
            TicketViewStyle.Instance.PropertyChanged +=
                this.TicketViewStyle_PropertyChanged;
        }

        /// <summary>
        /// Keeps the three boxes in step with live edits to the shared label style. Property names
        /// that are not listed are ignored.
        /// </summary>
        private void TicketViewStyle_PropertyChanged(
            object sender,
            PropertyChangedEventArgs e)
        {
            switch (e.PropertyName)
            {
                case "LabelFontFamily":
                case "LabelFontSize":
                case "LabelFontStyle":
                case "LabelFontWeight":
                    // Any font-related change rebuilds one Font from the current TicketViewStyle
                    // family and style, at the limit box's current size, and shares it with the
                    // other two boxes.
                    this.priceLimitUpDownControl.Font = new Font(
                        TicketViewStyle.Instance.LabelFontFamily.Source,
                        priceLimitUpDownControl.Font.Size,
                        this.GetDrawingFontStyle());
                    this.priceContStopUpDownControl.Font = this.priceLimitUpDownControl.Font;
                    this.priceContLimitUpDownControl.Font = this.priceLimitUpDownControl.Font;
                    break;

                // A foreground change converts the WPF colour once and copies it to all three
                // boxes.
                case "LabelForeground":
                    this.priceLimitUpDownControl.ForeColor = this.GetDrawingColor(
                        TicketViewStyle.Instance.LabelForegroundColor);
                    this.priceContStopUpDownControl.ForeColor =
                        this.priceLimitUpDownControl.ForeColor;
                    this.priceContLimitUpDownControl.ForeColor =
                        this.priceLimitUpDownControl.ForeColor;
                    break;
            }
        }

        /// <summary>
        /// Rebinds the quote buttons to the new context, moves the model subscription from the old
        /// context to the new one, then rebuilds the boxes and the panel visibility.
        /// </summary>
        private void CashTicketTabItemControl_DataContextChanged(
            object sender,
            DependencyPropertyChangedEventArgs e)
        {
            // Source is set to the new data context explicitly, so the IsEnabled bindings of the
            // nested quote buttons follow the new model, whatever their own DataContext is.
            var sellButtonBinding =
                new System.Windows.Data.Binding("IsSellButtonEnabled")
                {
                    Source = e.NewValue
                };
            System.Windows.Data.BindingOperations.SetBinding(
                this.CashQuoteControl.sellButton,
                IsEnabledProperty,
                sellButtonBinding);

            var buyButtonBinding =
                new System.Windows.Data.Binding("IsBuyButtonEnabled")
                {
                    Source = e.NewValue
                };
            System.Windows.Data.BindingOperations.SetBinding(
                this.CashQuoteControl.buyButton,
                IsEnabledProperty,
                buyButtonBinding);
            // The old model is unsubscribed here, before InitializeUpDownControls subscribes the
            // new one, so a model left behind no longer drives these boxes.
            var oldViewModel = e.OldValue as OrderTicketCashTabViewModel;
            if (oldViewModel != null)
            {
                oldViewModel.PropertyChanged -= this.CashTicketTabItemControl_PropertyChanged;
            }
            // Dispatcher.Invoke runs the setup synchronously on the control's dispatcher thread.
            // The boxes are therefore configured before the margin panels are recalculated on the
            // next line.
            this.Dispatcher.Invoke(new InitializeControlsDelegate(this.InitializeUpDownControls));
            this.UpdateMarginDataVisibility();
        }

        /// <summary>
        /// Chooses which buy and sell price panels are visible from the model's two button-enabled
        /// flags. It does nothing when the data context is null or not an
        /// OrderTicketCashTabViewModel.
        /// </summary>
        private void UpdateMarginDataVisibility()
        {
            // For cash orders, we will only show one row of prices below the quote for the side that cannot be traded.

            var viewModel = this.DataContext as OrderTicketCashTabViewModel;
            if (viewModel != null)
            {
                // Only buy enabled: both buy panels are shown and both sell panels hidden. The
                // next branch is the mirror case for sell.
                if (viewModel.IsBuyButtonEnabled && !viewModel.IsSellButtonEnabled)
                {
                    this.BuyTextPanelUp.Visibility = Visibility.Visible;
                    this.BuyTextPanelDn.Visibility = Visibility.Visible;
                    this.SellTextPanelUp.Visibility = Visibility.Hidden;
                    this.SellTextPanelDn.Visibility = Visibility.Hidden;
                }
                else if (!viewModel.IsBuyButtonEnabled && viewModel.IsSellButtonEnabled)
                {
                    this.SellTextPanelUp.Visibility = Visibility.Visible;
                    this.SellTextPanelDn.Visibility = Visibility.Visible;
                    this.BuyTextPanelUp.Visibility = Visibility.Hidden;
                    this.BuyTextPanelDn.Visibility = Visibility.Hidden;
                } 
                else if (viewModel.IsBuyButtonEnabled && viewModel.IsSellButtonEnabled)
                {
                    // With both sides enabled, hover decides which panel shows. All panels are
                    // hidden only when neither button is under the mouse, so a panel opened by
                    // QuoteViewButton_MouseEnter stays in place.
                    if(!this.CashQuoteControl.buyButton.IsMouseOver && !this.CashQuoteControl.sellButton.IsMouseOver)
                    {
                        this.SellTextPanelUp.Visibility = Visibility.Hidden;
                        this.SellTextPanelDn.Visibility = Visibility.Hidden;
                        this.BuyTextPanelUp.Visibility = Visibility.Hidden;
                        this.BuyTextPanelDn.Visibility = Visibility.Hidden;
                    }
                }
                else if (!viewModel.IsBuyButtonEnabled && !viewModel.IsSellButtonEnabled)
                {
                    // Neither side enabled: all four panels are hidden.
                    this.SellTextPanelUp.Visibility = Visibility.Hidden;
                    this.SellTextPanelDn.Visibility = Visibility.Hidden;
                    this.BuyTextPanelUp.Visibility = Visibility.Hidden;
                    this.BuyTextPanelDn.Visibility = Visibility.Hidden;
                }
            }
        }

        /// <summary>
        /// Lets InitializeUpDownControls be passed to Dispatcher.Invoke, which takes a Delegate.
        /// </summary>
        private delegate void InitializeControlsDelegate();

        /// <summary>
        /// Applies one model property change to the matching box. Each branch writes only when the
        /// box differs from the model, so a value that already matches causes no extra
        /// ValueChanged.
        /// </summary>
        private void UpdateUpDownControls(PropertyChangedEventArgs e)
        {
            // The property name is compared with ordinal-like invariant culture matching. Names
            // not listed here leave every box untouched.
            if (e.PropertyName.Equals(
                "RequestedPrice",
                StringComparison.InvariantCulture))
            {
                var amount = ((OrderTicketCashTabViewModel)this.DataContext).RequestedPrice;
                // Setting Value raises ValueChanged. That handler finds the model already equal,
                // skips the write back, and still invokes the OnRequestedPriceChanged binder.
                if (this.priceLimitUpDownControl.Value != amount)
                {
                    this.priceLimitUpDownControl.Value = amount;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedPriceMaximum",
                StringComparison.InvariantCulture))
            {
                var maximum = ((OrderTicketCashTabViewModel)this.DataContext).RequestedPriceMaximum;
                if (this.priceLimitUpDownControl.Maximum != maximum)
                {
                    // Changing Maximum makes the box pull its Value into the new range. The box's
                    // Value is then written back so the model holds the same figure. For example,
                    // a price of 150 with a new maximum of 100 leaves both the box and the model
                    // at 100.
                    this.priceLimitUpDownControl.Maximum = maximum;
                    ((OrderTicketCashTabViewModel)this.DataContext).RequestedPrice =
                        this.priceLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedPriceMinimum",
                StringComparison.InvariantCulture))
            {
                var minimum = ((OrderTicketCashTabViewModel)this.DataContext).RequestedPriceMinimum;
                if (this.priceLimitUpDownControl.Minimum != minimum)
                {
                    // Same write-back as for the maximum, now after raising or lowering the floor.
                    this.priceLimitUpDownControl.Minimum = minimum;
                    ((OrderTicketCashTabViewModel)this.DataContext).RequestedPrice =
                        this.priceLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedPriceIncrement",
                StringComparison.InvariantCulture))
            {
                var increment = ((OrderTicketCashTabViewModel)this.DataContext).RequestedPriceIncrement;
                // A step change only affects the arrow buttons, so nothing is written back to the
                // model.
                if (this.priceLimitUpDownControl.Increment != increment)
                {
                    this.priceLimitUpDownControl.Increment = increment;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedPriceDecimalPlaces",
                StringComparison.InvariantCulture))
            {
                var decimalPlaces = ((OrderTicketCashTabViewModel)this.DataContext).RequestedPriceDecimalPlaces;
                if (this.priceLimitUpDownControl.DecimalPlaces != decimalPlaces)
                {
                    // After the precision changes, the box's current Value is written back to the
                    // model's requested price.
                    this.priceLimitUpDownControl.DecimalPlaces = decimalPlaces;
                    ((OrderTicketCashTabViewModel)this.DataContext).RequestedPrice =
                        this.priceLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedContingentStop",
                StringComparison.InvariantCulture))
            {
                var amount = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStop;
                // Contingent stop branches follow the same rules as the requested price branches
                // above, on priceContStopUpDownControl.
                if (this.priceContStopUpDownControl.Value != amount)
                {
                    this.priceContStopUpDownControl.Value = amount;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedContingentStopMaximum",
                StringComparison.InvariantCulture))
            {
                var maximum = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStopMaximum;
                if (this.priceContStopUpDownControl.Maximum != maximum)
                {
                    this.priceContStopUpDownControl.Maximum = maximum;
                    ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStop =
                        this.priceContStopUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedContingentStopMinimum",
                StringComparison.InvariantCulture))
            {
                var minimum = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStopMinimum;
                if (this.priceContStopUpDownControl.Minimum != minimum)
                {
                    this.priceContStopUpDownControl.Minimum = minimum;
                    ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStop =
                        this.priceContStopUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedContingentStopIncrement",
                StringComparison.InvariantCulture))
            {
                var increment = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStopIncrement;
                if (this.priceContStopUpDownControl.Increment != increment)
                {
                    this.priceContStopUpDownControl.Increment = increment;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedContingentStopDecimalPlaces",
                StringComparison.InvariantCulture))
            {
                var decimalPlaces = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStopDecimalPlaces;
                if (this.priceContStopUpDownControl.DecimalPlaces != decimalPlaces)
                {
                    this.priceContStopUpDownControl.DecimalPlaces = decimalPlaces;
                    ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStop =
                        this.priceContStopUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedContingentLimit",
                StringComparison.InvariantCulture))
            {
                var amount = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimit;
                // Contingent limit branches follow the same rules as the requested price branches
                // above, on priceContLimitUpDownControl.
                if (this.priceContLimitUpDownControl.Value != amount)
                {
                    this.priceContLimitUpDownControl.Value = amount;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedContingentLimitMaximum",
                StringComparison.InvariantCulture))
            {
                var maximum = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimitMaximum;
                if (this.priceContLimitUpDownControl.Maximum != maximum)
                {
                    this.priceContLimitUpDownControl.Maximum = maximum;
                    ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimit =
                        this.priceContLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedContingentLimitMinimum",
                StringComparison.InvariantCulture))
            {
                var minimum = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimitMinimum;
                if (this.priceContLimitUpDownControl.Minimum != minimum)
                {
                    this.priceContLimitUpDownControl.Minimum = minimum;
                    ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimit =
                        this.priceContLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedContingentLimitIncrement",
                StringComparison.InvariantCulture))
            {
                var increment = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimitIncrement;
                if (this.priceContLimitUpDownControl.Increment != increment)
                {
                    this.priceContLimitUpDownControl.Increment = increment;
                }
            }
            else if (e.PropertyName.Equals(
                "RequestedContingentLimitDecimalPlaces",
                StringComparison.InvariantCulture))
            {
                var decimalPlaces = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimitDecimalPlaces;
                if (this.priceContLimitUpDownControl.DecimalPlaces != decimalPlaces)
                {
                    this.priceContLimitUpDownControl.DecimalPlaces = decimalPlaces;
                    ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimit =
                        this.priceContLimitUpDownControl.Value;
                }
            }
        }

        /// <summary>
        /// Lets UpdateUpDownControls be passed to Control.Invoke together with its event argument.
        /// </summary>
        private delegate void UpdateControlsDelegate(PropertyChangedEventArgs e);

        /// <summary>
        /// Handler on the current model's PropertyChanged. It first refreshes panel visibility for
        /// button flag changes, then routes price-related changes to the box that owns them.
        /// </summary>
        private void CashTicketTabItemControl_PropertyChanged(
            object sender,
            PropertyChangedEventArgs e)
        {
            // Visibility is refreshed on whatever thread raised the event; only the box updates
            // below are marshalled.
            if (e.PropertyName.Equals("IsSellButtonEnabled", StringComparison.InvariantCulture)
                || e.PropertyName.Equals("IsBuyButtonEnabled", StringComparison.InvariantCulture))
            {
                this.UpdateMarginDataVisibility();
            }

            switch (e.PropertyName)
            {
                case "RequestedPrice":
                case "RequestedPriceMaximum":
                case "RequestedPriceMinimum":
                case "RequestedPriceIncrement":
                case "RequestedPriceDecimalPlaces":
                    // InvokeRequired is true when the event arrives on a thread other than the one
                    // that created the box. Invoke then runs UpdateUpDownControls on the box's
                    // thread and waits for it to finish.
                    if (this.priceLimitUpDownControl.InvokeRequired)
                    {
                        this.priceLimitUpDownControl.Invoke(
                            new UpdateControlsDelegate(this.UpdateUpDownControls),
                            new object[]
                            {
                                e
                            });
                    }
                    else
                    {
                        this.UpdateUpDownControls(e);
                    }
                    break;

                case "RequestedContingentStop":
                case "RequestedContingentStopMaximum":
                case "RequestedContingentStopMinimum":
                case "RequestedContingentStopIncrement":
                case "RequestedContingentStopDecimalPlaces":
                    // The contingent stop group is marshalled through its own box, in the same way
                    // as the requested price group.
                    if (this.priceContStopUpDownControl.InvokeRequired)
                    {
                        this.priceContStopUpDownControl.Invoke(
                            new UpdateControlsDelegate(
                                this.UpdateUpDownControls),
                            new object[]
                            {
                                e
                            });
                    }
                    else
                    {
                        this.UpdateUpDownControls(e);
                    }
                    break;

                case "RequestedContingentLimit":
                case "RequestedContingentLimitMaximum":
                case "RequestedContingentLimitMinimum":
                case "RequestedContingentLimitIncrement":
                case "RequestedContingentLimitDecimalPlaces":
                    // The contingent limit group is marshalled through its own box, in the same
                    // way as the requested price group.
                    if (this.priceContLimitUpDownControl.InvokeRequired)
                    {
                        this.priceContLimitUpDownControl.Invoke(
                            new UpdateControlsDelegate(
                                this.UpdateUpDownControls),
                            new object[]
                            {
                                e
                            });
                    }
                    else
                    {
                        this.UpdateUpDownControls(e);
                    }
                    break;
            }
        }

        /// <summary>
        /// Pushes a user edit of the requested price box into the model, then calls the model's
        /// OnRequestedPriceChanged through the binder.
        /// </summary>
        private void priceLimitUpDownControl_ValueChanged(
            object sender,
            EventArgs e)
        {
            // This also covers the time before any data context has been applied, so the casts
            // below never see a null data context.
            if (!this.upDownControlDataInitialized)
            {
                return;
            }

            var amount = ((OrderTicketCashTabViewModel)this.DataContext).RequestedPrice;
            // The model is written only when it differs from the box. A change that came from the
            // model therefore does not bounce back into it.
            if (this.priceLimitUpDownControl.Value != amount)
            {
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedPrice = this.priceLimitUpDownControl.Value;
            }
            // Called even when the model already matched, so OnRequestedPriceChanged runs for
            // model-driven changes as well as user edits.
            this.priceLimitValueChangedBinder.InvokeMethod();
        }

        /// <summary>
        /// Same flow as the requested price handler, for the contingent stop and
        /// OnRequestedContingentStopChanged.
        /// </summary>
        private void priceContStopUpDownControl_ValueChanged(
            object sender,
            EventArgs e)
        {
            if (!this.upDownControlDataInitialized)
            {
                return;
            }

            var amount = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStop;
            if (this.priceContStopUpDownControl.Value != amount)
            {
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentStop =
                    this.priceContStopUpDownControl.Value;
            }
            this.priceContStopValueChangedBinder.InvokeMethod();
        }

        /// <summary>
        /// Same flow as the requested price handler, for the contingent limit and
        /// OnRequestedContingentLimitChanged.
        /// </summary>
        private void priceContLimitUpDownControl_ValueChanged(
            object sender,
            EventArgs e)
        {
            if (!this.upDownControlDataInitialized)
            {
                return;
            }

            var amount = ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimit;
            if (this.priceContLimitUpDownControl.Value != amount)
            {
                ((OrderTicketCashTabViewModel)this.DataContext).RequestedContingentLimit =
                    this.priceContLimitUpDownControl.Value;
            }
            this.priceContLimitValueChangedBinder.InvokeMethod();
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Hover only changes panels when both sides are tradable. With one side disabled, the
        /// one-sided layout from UpdateMarginDataVisibility stays in place.
        /// </summary>
        private void QuoteViewButton_MouseEnter(object sender, MouseEventArgs e)
        {
            if (this.CashQuoteControl.buyButton.IsEnabled
                && this.CashQuoteControl.sellButton.IsEnabled)
            {
                // The entered button is identified by its Command being OrderCommands.Buy or
                // OrderCommands.Sell. A button with any other command changes nothing.
                var button = e.OriginalSource as System.Windows.Controls.Button;

                if (button.Command == OrderCommands.Buy)
                {
                    this.BuyTextPanelUp.Visibility = Visibility.Visible;
                    this.BuyTextPanelDn.Visibility = Visibility.Visible;
                    this.SellTextPanelUp.Visibility = Visibility.Hidden;
                    this.SellTextPanelDn.Visibility = Visibility.Hidden;
                }
                else if (button.Command == OrderCommands.Sell)
                {
                    this.SellTextPanelUp.Visibility = Visibility.Visible;
                    this.SellTextPanelDn.Visibility = Visibility.Visible;
                    this.BuyTextPanelUp.Visibility = Visibility.Hidden;
                    this.BuyTextPanelDn.Visibility = Visibility.Hidden;
                }

            }
        }

        /// <summary>
        /// Leaving a quote button hides all four panels, but only when both buttons are enabled.
        /// This matches the hidden state that UpdateMarginDataVisibility gives when nothing is
        /// hovered.
        /// </summary>
        void QuoteViewButton_MouseLeave(object sender, MouseEventArgs e)
        {
            if (this.CashQuoteControl.buyButton.IsEnabled
                && this.CashQuoteControl.sellButton.IsEnabled)
            {
                this.SellTextPanelUp.Visibility = Visibility.Hidden;
                this.SellTextPanelDn.Visibility = Visibility.Hidden;
                this.BuyTextPanelUp.Visibility = Visibility.Hidden;
                this.BuyTextPanelDn.Visibility = Visibility.Hidden;

            }
        }
        #endregion
    }
}
