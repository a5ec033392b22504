/*
 * A combo box that copies the chosen item's string form into its Text. When the Return key is
 * released, it pushes that Text through its binding to the source, so selection changes feed Text
 * and the key handler commits it.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Models;

namespace PTPresentation.Controls
{
    public class AccountsOfficeComboBox: ComboBox
    {
        public AccountsOfficeComboBox()
        {
        }

        protected override void OnInitialized(EventArgs e)
        {
            base.OnInitialized(e); 
        }
         
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();      
        }

        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);

           if(e.Key == Key.Return
               || e.Key == Key.Return) 
           { 
               UpdateDataSource(); 
           } 
        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            // With no selection, for example when typed text matches no item, the typed Text is
            // left as it is.
            if(this.SelectedItem != null)
            {
                this.Text = this.SelectedItem.ToString();
            }


            base.OnSelectionChanged(e);
        }

        private void UpdateDataSource()
        {
            // Without a Text binding there is nothing to commit, so the call is skipped.
            var expression = this.GetBindingExpression(ComboBox.TextProperty);
            if (expression != null)
            {
                expression.UpdateSource();
            }
        }  
    }
}
