/*
 * Describes the state a view exposes for choosing a person and an account office. That state
 * covers selected indexes, combo and text box text, visibility, enabled and editable flags, tool
 * tips and the two backing collections. The interface is generic over the person type.
 */
using System.Collections.Generic;

namespace Models.Accounts
{
    public interface IAccountManagerDataProvider<TPerson>
    {
        bool Visible { get; set; }
        int PersonsSelectedIndex { get; set; }
        string PersonComboBoxText { get; set; }
        string PersonTextBoxText { get; set; }
        bool IgnorePersonComboText { get; set; }
        bool IsPersonComboBoxVisible { get; set; }
        bool IsPersonTextBoxVisible { get; set; }
        bool IsPersonComboBoxEnabled { get; set; }
        bool IsPersonTextBoxEnabled { get; set; }
        int AccountOfficesSelectedIndex { get; set; }
        string AccountOfficeComboBoxText { get; set; }
        bool IsAccountOfficeComboBoxVisible { get; set; }
        bool IsAccountOfficesComboBoxEnabled { get; set; }
        bool IsAccountOfficesComboBoxEditable { get; set; }
        IEnumerable<TPerson> PersonsCollection { get; set; }
        TPerson SelectedPerson{ get; set; }
        IEnumerable<PTAccountListItem> AccountOfficesCollection { get; set; }
        PTAccountListItem OfficeSelected { get; set; }
        string OfficeToolTipText { get; set; }
        string PersonToolTipText { get; set; }

        /// <summary>
        /// These replace the person or office lists as a whole. How the selection, text and index
        /// properties respond is up to each implementation.
        /// </summary>
        void UpdatePersonsCollection(List<TPerson> personsList);
        void UpdateAccountOfficesCollection(List<PTAccountListItem> officesList);
    }
}
