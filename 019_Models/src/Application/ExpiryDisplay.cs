/*
 * Holds the display strings, expiry date, tenor and days-to-expiry values for one option expiry.
 */
using System;


namespace Models.Application
{
    public class ExpiryDisplay
    {
        public string shortTitle;
        public string descriptionTitle;
        public string detailString;
        public DateTime expiryDate;
        public string expiryDateString;
        public string tenor;
        public string unselectedDisplay;
        public string selectedDisplay;
        public Double FractionalDTE;
        private Double m_calDTE;

        public Double CalDTE
        {
            get
            {
                // A non-zero calendar value wins; otherwise FractionalDTE is returned. For
                // example, unset (0) with FractionalDTE 2.5 gives 2.5.
                if (m_calDTE != 0)
                {
                    return m_calDTE;
                }
                return FractionalDTE;
            }
            set { m_calDTE = value; }
        }
    }
}
