/*
 * Code-behind for a selector view. The constructor attaches Interactivity event triggers that call
 * DataContext methods named by string. Two commission box handlers limit the box to digits with at
 * most one dot: the first filters each keystroke, and the second validates the resulting text.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using PTPresentation.Util;
using System.Windows.Interactivity;

namespace PTPresentation.Controls
{
    public partial class AccountsSelectorControl : UserControl
    {
        public AccountsSelectorControl()
        {
            InitializeComponent();
            // Method names are plain strings here, so they must match the view-model's method
            // names exactly, and the compiler cannot check them.
            Interaction.GetTriggers(this.AccountsComboBox).Add(CreateEventTrigger("SelectionChanged", "OnOfficeSelectionChanged"));
            Interaction.GetTriggers(this.IndividualAccountsComboBox).Add(CreateEventTrigger("SelectionChanged", "OnPersonNumberSelectionChanged"));
            Interaction.GetTriggers(this.CommissionTextBox).Add(CreateEventTrigger("TextChanged", "OnCommissionTextBoxTextChanged"));
            Interaction.GetTriggers(this.CommissionOverrideCheckBox).Add(CreateEventTrigger("Checked", "OnCommissionOverrideCheckBoxChecked"));
            Interaction.GetTriggers(this.CommissionOverrideCheckBox).Add(CreateEventTrigger("Unchecked", "OnCommissionOverrideCheckBoxUnchecked"));


        }

        private static System.Windows.Interactivity.EventTrigger CreateEventTrigger(string eventName, string methodName)
        {
            var eventTrigger = new System.Windows.Interactivity.EventTrigger(eventName);
            var methodAction = new DataContextMethodViewActionBinder();
            methodAction.MethodName = methodName;
            eventTrigger.Actions.Add(methodAction);
            return eventTrigger;
        }

        private void CommissionTextBox_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            // The pattern is anchored only at the start, so it checks just the first character of
            // the input: "7" and "." pass, while "a" is rejected.
            e.Handled = !Regex.IsMatch(e.Text,"^[0-9\\.]");
            // A dot is also rejected when the box already holds one, so "1.5" cannot take a second
            // dot.
            if (!e.Handled && CommissionTextBox.Text!=null && e.Text == "." && CommissionTextBox.Text.Contains('.'))
                e.Handled = true;
        }

        private void CommissionTextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            if(CommissionTextBox.Text!=null)
                CommissionTextBox.Text = CommissionTextBox.Text.Trim();
            // This check also covers pasted or programmatic text that the keystroke filter never
            // saw. Empty text fails this pattern and stays empty.
            string pattern = @"^[0-9\.]+$";
            if(!Regex.IsMatch(CommissionTextBox.Text, pattern))
                CommissionTextBox.Text = string.Empty;
            else
            {
                var dotSplits = CommissionTextBox.Text.Split(new char[] { '.' });
                // "1.2.3" splits into three parts and is cleared, while "1.2" gives two parts and
                // is kept.
                if (dotSplits != null && dotSplits.Length > 2)
                    CommissionTextBox.Text = string.Empty;
            }
            // Rewriting Text moves the caret, so it is put back at the end of the text.
            CommissionTextBox.SelectionStart= string.IsNullOrEmpty(CommissionTextBox.Text)?0 :CommissionTextBox.Text.Length; 
        }
    }
}
