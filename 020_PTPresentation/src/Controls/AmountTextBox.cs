/*
 * A right-aligned amount entry box. On focus it selects the whole value and reformats it with
 * Precision decimals, and typed input is limited to digits and one decimal separator of the
 * current culture. Optional letter shortcuts multiply the current value, and Return pushes Text to
 * its binding source. Filtering relies on conversion exceptions: input that fails to convert is
 * caught and marked handled, so it never reaches the text.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input; 
using System.Globalization;

namespace PTPresentation.Controls
{
    public class AmountTextBox : TextBox
    {
        /// <summary>
        /// Registered without metadata, so Precision defaults to 0 and focus formats with no
        /// decimals unless it is set.
        /// </summary>
        private static readonly DependencyProperty PrecisionProperty = DependencyProperty.Register(
            "Precision",
            typeof(ushort),
            typeof(AmountTextBox));

     

        static AmountTextBox()
        {
            // Points the default style at TextBox, so the control picks up the standard TextBox
            // template instead of needing its own.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(
                typeof(AmountTextBox),
                new FrameworkPropertyMetadata(typeof(TextBox)));
        }

        /// <summary>
        /// Maps a typed letter to a multiplier for the current value: 5 followed by 'k' gives 5000.
        /// It is used only when IsShortcutsEnabled is true, which it is not by default.
        /// </summary>
        public IDictionary<char, Func<double, double>> ShortCuts { get; set; }

        public AmountTextBox()
        {
            TextAlignment = TextAlignment.Right;
            ShortCuts = new Dictionary<char, Func<double, double>>();
            ShortCuts.Add('h', x => x * 100);
            ShortCuts.Add('k', x => x * 1000);
            ShortCuts.Add('m', x => x * 1000000);
            ShortCuts.Add('b', x => x * 1000000000);
        }

        public bool IsShortcutsEnabled { get; set; }

        public ushort Precision
        {
            get { return (ushort)GetValue(PrecisionProperty); }
            set { SetValue(PrecisionProperty, value); }
        }

        protected override void OnPreviewGotKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            base.OnPreviewGotKeyboardFocus(e);
            // Selecting everything on keyboard focus, mouse capture and stylus capture lets the
            // first keystroke replace the whole amount.
            this.SelectAll();
        }

        protected override void OnGotMouseCapture(MouseEventArgs e)
        {
            base.OnGotMouseCapture(e);
            this.SelectAll();
        }

        protected override void OnGotStylusCapture(StylusEventArgs e)
        {
            base.OnGotStylusCapture(e);
            this.SelectAll();
        }


        protected override void OnGotFocus(RoutedEventArgs e)
        {
            base.OnGotFocus(e);


            string currentValue = this.Text.Trim();

            double parsed = 0.0;
            // Empty text becomes 0 in the chosen format, and text that fails to parse is left as
            // typed. With Precision 2 in an en-US culture, "$1234.5" becomes "1,234.50".
            if (currentValue.Length == 0 || double.TryParse(currentValue, NumberStyles.Currency, NumberFormatInfo.CurrentInfo, out parsed))
                currentValue = parsed.ToString("n" + Precision.ToString());


            this.Text = currentValue;
            // Setting Text drops the earlier selection, so the text is selected again.
            this.SelectAll();
           
        }

        protected override void OnLostFocus(RoutedEventArgs e)
        {
            base.OnLostFocus(e); 
            finishEdit();
        }

        private void finishEdit()
        {
             
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e.Key == Key.Return)
            { 
                finishEdit();
                var expression = this.GetBindingExpression(TextProperty);
                if (expression != null) {
                    expression.UpdateSource();
                }    
                // Marked handled so that routed handlers further up, which skip handled events, do
                // not also act on this Return.
                e.Handled = true;
            }
            base.OnKeyDown(e);
        }

        protected override void OnPreviewTextInput(TextCompositionEventArgs e)
        {
            // Only keyboard-focused input is filtered; any other input passes straight to the
            // base.
            if (this.IsKeyboardFocused)
            {
                try
                {
                    if (this.IsShortcutsEnabled && this.ShortCuts != null && e.Text.Length == 1)
                    {
                        char shortCut = e.Text.ToCharArray()[0];
                        if (this.ShortCuts.ContainsKey(shortCut))
                        {
                            var f = this.ShortCuts == null ? null : this.ShortCuts[shortCut];
                            var v = this.Text.Trim();
                            var s = (v.Length == 0 ? 1.0 : Convert.ToDouble(v));
                            s = f(s);
                            e.Handled = true;
                            this.Text = s.ToString();
                            base.OnPreviewTextInput(e);
                        }
                        else
                        {
                            // Anything other than the decimal separator must convert as an
                            // unsigned integer, so a digit passes while a letter or minus sign
                            // throws. A second separator is marked handled and dropped.
                            if (!NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.Equals(e.Text))
                                Convert.ToUInt64(e.Text);
                            else if (this.Text.Contains(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
                                e.Handled = true;
                            base.OnPreviewTextInput(e);
                        }

                    }
                    else
                    {
                        if (!NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.Equals(e.Text))
                            Convert.ToUInt64(e.Text);
                        else if (this.Text.Contains(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
                            e.Handled = true;
                        base.OnPreviewTextInput(e);
                    }
                }
                catch (Exception ex)
                {
                    // Every conversion failure lands here, and the input is rejected.
                    e.Handled = ex != null ? true : false;
                }
            }
            else
                base.OnPreviewTextInput(e);
        }
    }
}
