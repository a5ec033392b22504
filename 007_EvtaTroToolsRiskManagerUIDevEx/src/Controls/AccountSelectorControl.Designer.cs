using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.RiskManager.View.Data;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using EvtaTro.Tools.Common.UI.DevEx.Controls;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls
{
    public partial class AccountSelectorControl : AccountSelectorControlBase
    {
        public event EventHandler OfficeValueChanged;
        public event EventHandler CustomerValueChanged;

        public AccountSelectorControl()
        {
            InitializeComponent();
        }

        protected override Control OfficeDropDown
        {
            get { return cboOffices; }
        }

        protected override Control PersonDropDown
        {
            get { return cboCustomers; }
        }

        protected override Control Panel
        {
            get { return PanelLine; }
        }

        public long CustomerEditValue
        {
            get
            {
                return (long)cboCustomers.EditValue;
            }
            set
            {
                cboCustomers.EditValue = value;
            }
        }

        public long OfficeEditValue
        {
            get
            {
                return (long)cboOffices.EditValue;
            }
            set
            {
                cboOffices.EditValue = value;
            }
        }

        public bool CustomerDropDownVisible
        {
            get
            {
                return cboCustomers.Visible;
            }
            set
            {
                cboCustomers.Visible = value;
            }
        }

        public bool OfficeDropDownVisible
        {
            get
            {
                return cboOffices.Visible;
            }
            set
            {
                cboOffices.Visible = value;
            }
        }

        public void SetupOffices(IEnumerable<OfficeData> officeDataSource, OfficeData selectedOffice, EventHandler officeValueChangedHandler)
        {
            if (officeValueChangedHandler != null)
            {
                OfficeValueChanged -= officeValueChangedHandler;
            }
            SetupOfficesCore(officeDataSource, selectedOffice);
            if (officeValueChangedHandler != null)
            {
                OfficeValueChanged += officeValueChangedHandler;
            }
        }

        private void SetupOfficesCore(IEnumerable<OfficeData> officeDataSource, OfficeData selectedOffice)
        {
            LookUpEditBindingHelper.SetupLookUpEdit(cboOffices, officeDataSource.ToArray(), selectedOffice, cboOffices_EditValueChanged);
        }

        public void SetupCustomers(IEnumerable<CustomerData> customerDataSource, CustomerData selectedCustomer, EventHandler customerValueChangedHandler)
        {
            if (customerValueChangedHandler != null)
            {
                CustomerValueChanged -= customerValueChangedHandler;
            }
            SetupCustomersCore(customerDataSource, selectedCustomer);
            if (customerValueChangedHandler != null)
            {
                CustomerValueChanged += customerValueChangedHandler;
            }
        }

        private void SetupCustomersCore(IEnumerable<CustomerData> customerDataSource, CustomerData selectedCustomer)
        {
            LookUpEditBindingHelper.SetupLookUpEdit(cboCustomers, customerDataSource.ToArray(), selectedCustomer, cboCustomers_EditValueChanged);
        }

        public OfficeData GetOfficeEditValue()
        {
            return LookUpEditBindingHelper.GetEditValue<OfficeData>(cboOffices);
        }

        public CustomerData GetCustomerEditValue()
        {
            return LookUpEditBindingHelper.GetEditValue<CustomerData>(cboCustomers);
        }

        public void SubscribeToEditorEvents(EventHandler officeChangedHandler, EventHandler customerChangedHandler)
        {
            OfficeValueChanged += officeChangedHandler;
            CustomerValueChanged += customerChangedHandler;
        }



        private void cboOffices_EditValueChanged(object sender, System.EventArgs e)
        {
            OnOfficeValueChanged(e);
        }

        protected virtual void OnOfficeValueChanged(EventArgs e)
        {
            if (OfficeValueChanged != null)
            {
                OfficeValueChanged(this, e);
            }
        }


        private void cboCustomers_EditValueChanged(object sender, System.EventArgs e)
        {
            OnCustomerValueChanged(e);
        }

        protected virtual void OnCustomerValueChanged(EventArgs e)
        {
            if (CustomerValueChanged != null)
            {
                CustomerValueChanged(this, e);
            }
        }

        private void OnDropDownVisibleChanged(object sender, EventArgs e)
        {
            SetComboSizes();
        }
    }
}
