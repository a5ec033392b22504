/*
 * Holds the state behind an account selector panel: the office list and its selection, the person
 * list, selection and typed text, a commission value with its override check box, and a visible or
 * enabled flag for each control. Each bound property reads and writes the ViewModel base store
 * through GetValue and SetValue under a string key, and the constructor seeds the starting values.
 * An owner fills the lists either through the IAccountManagerDataProvider members or through the
 * two Update methods. The On methods turn view actions into the four public events, which carry
 * only the sender.
 */
using PTPresentation.Models;
using PTPresentation.Models.Accounts;
using PTPresentation.Util;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Visible and both collections implement IAccountManagerDataProvider explicitly, so code
    /// holding the interface works through plain bool and IEnumerable members while the public
    /// properties expose the concrete ObservableCollection types.
    /// </summary>
    public class AccountsSelectorViewModel : ViewModel, IAccountManagerDataProvider<PTListItem<string>>
    {
        public event EventHandler OfficeSelectionChanged;
        public event EventHandler PersonNumberSelectionChanged;

        public event EventHandler CommissionValueChanged;
        public event EventHandler CommissionOverrideCheckStateChanged;

        /// <summary>
        /// Every bool, int and double property kept in the store gets a value here, so the unboxing
        /// casts in their getters always find a stored value of the right type. OfficeSelected,
        /// SelectedPerson, both collections, AccountOfficeComboBoxText and the tool tip texts are
        /// not set here.
        /// </summary>
        public AccountsSelectorViewModel()
        {
            // The account panel starts hidden until an owner sets this flag or the interface's
            // Visible member, which maps onto it.
            IsDisplayAccountPanelVisible = false;
            IsControlEnabled = true;

            // -1 means no person is selected, the same value WPF selectors use for an empty
            // selection.
            PersonsSelectedIndex = -1;
            IsPersonTextBoxVisible = true;
            IsPersonTextBoxEnabled = true;

            IsCommissionOverrideCheckBoxVisible = true;
            IsCommissionOverrideCheckBoxChecked = false;
            Commission = 0.0;


            PersonsSelectedIndex = -1;
            PersonTextBoxText = string.Empty;

            PersonComboBoxText = string.Empty;
            IsPersonComboBoxVisible = true;
            IsPersonComboBoxEnabled = true;
            PersonIsTextBox = false;

            IsAccountOfficesComboBoxEnabled = true;
            IsAccountOfficesComboBoxEditable = false;
            IsAccountOfficeComboBoxVisible = true;

            // -1 leaves the office list without a selection at start.
            AccountOfficesSelectedIndex = -1;
        }

        /// <summary>
        /// A plain auto-property outside the keyed store: it starts false, is not seeded by the
        /// constructor and does not go through SetValue.
        /// </summary>
        public bool IgnorePersonComboText { get; set; }

        #region Data Context for View (Bindings in XAML for the properties below)

        /// <summary>
        /// Each property below pairs GetValue and SetValue on one literal key; the two strings must
        /// match, or the setter writes a value the getter never reads.
        /// </summary>
        public bool IsDisplayAccountPanelVisible
        {
            get { return (bool)GetValue("IsDisplayAccountPanelVisible"); }
            set { SetValue("IsDisplayAccountPanelVisible", value); }
        }

        /// <summary>
        /// Interface alias for IsDisplayAccountPanelVisible: both names read and write the same
        /// stored value.
        /// </summary>
        bool IAccountManagerDataProvider<PTListItem<string>>.Visible
        {
            get { return this.IsDisplayAccountPanelVisible; }
            set { this.IsDisplayAccountPanelVisible = value; }
        }

        /// <summary>
        /// The null test skips raising when no handler is attached; each On method passes this view
        /// model as sender and an empty EventArgs, so handlers read the new state from the
        /// properties.
        /// </summary>
        public void OnOfficeSelectionChanged()
        {
            if (OfficeSelectionChanged != null)
            {
                OfficeSelectionChanged(this, new EventArgs());
            }
        }

        public void OnPersonNumberSelectionChanged()
        {
            if (PersonNumberSelectionChanged != null)
            {
                PersonNumberSelectionChanged(this, new EventArgs());
            }

        }

        public void OnCommissionTextBoxTextChanged()
        {
            if (CommissionValueChanged != null)
            {
                CommissionValueChanged(this, new EventArgs());
            }
        }

        public void OnCommissionOverrideCheckBoxChecked()
        {
            if (CommissionOverrideCheckStateChanged != null)
            {
                CommissionOverrideCheckStateChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Delegates to the checked handler, so checking and unchecking raise the same
        /// CommissionOverrideCheckStateChanged event; a handler learns the new state only from
        /// IsCommissionOverrideCheckBoxChecked.
        /// </summary>
        public void OnCommissionOverrideCheckBoxUnchecked()
        {
            this.OnCommissionOverrideCheckBoxChecked();
        }

        public bool IsControlEnabled
        {
            get { return (bool)GetValue("IsControlEnabled"); }
            set { SetValue("IsControlEnabled", value); }
        }

        //  Commission Options
        public bool IsPersonTextBoxVisible
        {
            get { return (bool)GetValue("IsPersonTextBoxVisible"); }
            set { SetValue("IsPersonTextBoxVisible", value); }
        }

        public bool IsPersonTextBoxEnabled
        {
            get { return (bool)GetValue("IsPersonTextBoxEnabled"); }
            set { SetValue("IsPersonTextBoxEnabled", value); }
        }

        public bool IsCommissionOverrideCheckBoxVisible
        {
            get { return (bool)GetValue("IsCommissionOverrideCheckBoxVisible"); }
            set { SetValue("IsCommissionOverrideCheckBoxVisible", value); }
        }

        public bool IsCommissionOverrideCheckBoxChecked
        {
            get { return (bool)GetValue("IsCommissionOverrideCheckBoxChecked"); }
            set { SetValue("IsCommissionOverrideCheckBoxChecked", value); }
        }

        public double Commission
        {
            get { return (double)GetValue("Commission"); }
            set
            { SetValue("Commission", value); }
        }

        public PTAccountListItem OfficeSelected
        {
            get { return (PTAccountListItem)GetValue("OfficeSelected"); }
            set { SetValue("OfficeSelected", value); }
        }

        /// <summary>
        /// Interface view of the office list: reading returns the stored ObservableCollection
        /// itself.
        /// </summary>
        IEnumerable<PTAccountListItem> IAccountManagerDataProvider<PTListItem<string>>.AccountOfficesCollection
        {
            get { return this.AccountOfficesCollection; }
            // The as cast passes only an ObservableCollection<PTAccountListItem> through; any
            // other sequence, for example a List, becomes null and replaces the stored collection
            // with null.
            set { this.AccountOfficesCollection = value as ObservableCollection<PTAccountListItem>; }
        }

        public ObservableCollection<PTAccountListItem> AccountOfficesCollection
        {
            get { return (ObservableCollection<PTAccountListItem>)GetValue("AccountOfficesCollection"); }
            // Private setter: outside code replaces the list only through the interface member or
            // UpdateAccountOfficesCollection.
            private set
            {
                SetValue("AccountOfficesCollection", value);
            }
        }

        public PTListItem<string> SelectedPerson
        {
            get { return (PTListItem<string>)GetValue("SelectedPerson"); }
            set { SetValue("SelectedPerson", value); }
        }

        public int PersonsSelectedIndex
        {
            get { return (int)GetValue("PersonsSelectedIndex"); }
            set { SetValue("PersonsSelectedIndex", value); }
        }

        public string PersonTextBoxText
        {
            get { return (string)GetValue("PersonTextBoxText"); }
            set { SetValue("PersonTextBoxText", value); }
        }

        public string PersonComboBoxText
        {
            get { return (string)GetValue("PersonComboBoxText"); }
            set { SetValue("PersonComboBoxText", value); }
        }

        public bool IsPersonComboBoxVisible
        {
            get { return (bool)GetValue("IsPersonComboBoxVisible"); }
            set { SetValue("IsPersonComboBoxVisible", value); }
        }

        public bool IsPersonComboBoxEnabled
        {
            get { return (bool)GetValue("IsPersonComboBoxEnabled"); }
            set { SetValue("IsPersonComboBoxEnabled", value); }
        }

        public bool PersonIsTextBox
        {
            get { return (bool)GetValue("PersonIsTextBox"); }
            set { SetValue("PersonIsTextBox", value); }
        }

        IEnumerable<PTListItem<string>> IAccountManagerDataProvider<PTListItem<string>>.PersonsCollection
        {
            get { return this.PersonsCollection; }
            // Same rule as the office list: a sequence that is not an
            // ObservableCollection<PTListItem<string>> is stored as null.
            set { this.PersonsCollection = value as ObservableCollection<PTListItem<string>>; }
        }

        public ObservableCollection<PTListItem<string>> PersonsCollection
        {
            get { return (ObservableCollection<PTListItem<string>>)GetValue("PersonsCollection"); }
            // Private, so the persons list changes only through the interface member or
            // UpdatePersonsCollection.
            private set
            {
                SetValue("PersonsCollection", value);
            }
        }

        public bool IsAccountOfficesComboBoxEnabled
        {
            get { return (bool)GetValue("IsAccountOfficesComboBoxEnabled"); }
            set { SetValue("IsAccountOfficesComboBoxEnabled", value); }
        }

        public bool IsAccountOfficesComboBoxEditable
        {
            get { return (bool)GetValue("IsAccountOfficesComboBoxEditable"); }
            set { SetValue("IsAccountOfficesComboBoxEditable", value); }
        }

        public bool IsAccountOfficeComboBoxVisible
        {
            get { return (bool)GetValue("IsAccountOfficeComboBoxVisible"); }
            set { SetValue("IsAccountOfficeComboBoxVisible", value); }
        }

        public int AccountOfficesSelectedIndex
        {
            get { return (int)GetValue("AccountOfficesSelectedIndex"); }
            set { SetValue("AccountOfficesSelectedIndex", value); }
        }

        public string AccountOfficeComboBoxText
        {
            get { return (string)GetValue("AccountOfficeComboBoxText"); }

            set { SetValue("AccountOfficeComboBoxText", value); }
        }

        public string OfficeToolTipText
        {
            get { return (string)GetValue("OfficeToolTipText"); }
            set { SetValue("OfficeToolTipText", value); }
        }

        public string PersonToolTipText
        {
            get { return (string)GetValue("PersonToolTipText"); }
            set { SetValue("PersonToolTipText", value); }
        }
        #endregion

        /// <summary>
        /// Copies the given list into a fresh ObservableCollection and stores it in one assignment,
        /// so the property is set once to an already filled collection, and later edits to
        /// officesList do not reach the stored one.
        /// </summary>
        public void UpdateAccountOfficesCollection(List<PTAccountListItem> officesList)
        {
            var collection = new ObservableCollection<PTAccountListItem>();
            // A null list throws here before anything is stored; an empty list stores an empty
            // collection. Order and duplicates are kept as given.
            foreach (var office in officesList)
            {
                collection.Add(office);
            }

            AccountOfficesCollection = collection;
        }

        /// <summary>
        /// Works like UpdateAccountOfficesCollection for persons: for example, a list of three
        /// items becomes a new three-item collection that replaces the previous PersonsCollection,
        /// whatever it held.
        /// </summary>
        public void UpdatePersonsCollection(List<PTListItem<string>> personsList)
        {
            var collection = new ObservableCollection<PTListItem<string>>();
            foreach (var person in personsList)
            {
                collection.Add(person);
            }

            PersonsCollection = collection;
        }
    }
}
