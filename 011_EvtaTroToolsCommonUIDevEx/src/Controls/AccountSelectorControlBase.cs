using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    /// <summary>
    /// Represents the base class for the account selector control that
    /// displays a list of offices and a list of account of the person
    /// that is assigned to the selected office.
    /// </summary>
    /// <remarks>
    /// You should perform additional steps in the following methods of
    /// derived classes:
    /// <list type="bullet">
    /// <listheader>
    /// <description>Additional steps that should be performed in the following methods of derived classes:</description>
    /// </listheader>
    /// <item><description><see cref="SetComboSizes"/></description></item>
    /// </list>
    /// </remarks>
    public class AccountSelectorControlBase : UserControl
    {
        /// <summary>
        /// Derived classes must override all three. These getters throw, so the null check in
        /// SetComboSizes only helps overrides that return null.
        /// </summary>
        protected virtual Control OfficeDropDown
        {
            get
            {
                throw new NotImplementedException("This property is not supported in the base control.");
            }
        }
        protected virtual Control PersonDropDown
        {
            get
            {
                throw new NotImplementedException("This property is not supported in the base control.");
            }
        }
        protected virtual Control Panel
        {
            get
            {
                throw new NotImplementedException("This property is not supported in the base control.");
            }
        }

        protected AccountSelectorControlBase()
        {
            // The person box takes 60% of the width left after the separator panel.
            PersonWidthPercent = 60;
        }

        /// <summary>
        /// Gets or sets the width of the person box, expressed as a
        /// percentage of the control's width.
        /// </summary>
        [Description("Gets or sets the width of the person box, expressed as a percentage of the control's width.")]
        public int PersonWidthPercent { get; set; }

        /// <summary>
        /// Sets the width of the two combo boxes based on the values
        /// specified. A vertical bar is automatically added in between
        /// these two combo boxes.
        /// </summary>
        protected virtual void SetComboSizes()
        {
            // If any part is missing, layout is skipped and the current sizes stay.
            if (OfficeDropDown == null || PersonDropDown == null || Panel == null)
                return;

            if (OfficeDropDown.Visible && PersonDropDown.Visible)
            {
                // Example: width 500, panel 10, percent 60 gives office (490 * 40) / 100 = 196.
                // The panel then sits at 196 and the person box at 206 with width 294. Integer
                // division truncates, and the person box absorbs the remainder. Percentages
                // outside 0 to 100 give a negative or oversized office width.
                OfficeDropDown.Width = (this.Width - Panel.Width) * (100 - PersonWidthPercent) / 100;
                // Centres the separator vertically.
                Panel.Top = (this.Height - Panel.Height) / 2;
                Panel.Left = OfficeDropDown.Width;
                Panel.Visible = true;

                PersonDropDown.Left = Panel.Left + Panel.Width;
                PersonDropDown.Width = this.Width - PersonDropDown.Left;
            }
            else
            {
                // With only one box visible it fills the whole width. If both are hidden, the
                // person box gets the full width while still hidden.
                Panel.Visible = false;
                if (OfficeDropDown.Visible)
                {
                    OfficeDropDown.Width = this.Width;
                    OfficeDropDown.Left = 0;
                }
                else
                {
                    PersonDropDown.Width = this.Width;
                    PersonDropDown.Left = 0;
                }
            }
        }
    }
}
