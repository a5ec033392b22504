/*
 * Date editor that uses a custom popup form and can reject days before the trader service's server
 * date. Validation passes when no service is set or when AllowOldDates is true; otherwise a day
 * must be on or after the server's today. The popup receives ValidateDateTime as a delegate, and
 * assigning a service moves the editor's value to the server time.
 */
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;
using System;
using System.ComponentModel;
using EditorsForms = EvtaTro.Tools.Common.UI.DevEx.Forms;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTDevxDateEdit : DateEdit
    {
        private EditorsForms.PTDevxPopupDateEditForm popupDateEditForm;

        private IEvtaTroTraderService mEvtaTroTraderService;

        public bool AllowOldDates;

        static PTDevxDateEdit() => PTDevxRepositoryItemDateEdit.Register();

        /// <summary>
        /// The parameterless constructor allows old dates by default.
        /// </summary>
        public PTDevxDateEdit()
            : this(true)
        {
        }

        public PTDevxDateEdit(bool allowOldDates)
            : base()
        {
            AllowOldDates = allowOldDates;
        }

        protected override DevExpress.XtraEditors.Popup.PopupBaseForm CreatePopupForm()
        {
            // A new popup form is built on each call and handed ValidateDateTime so it can check
            // the days selected in it.
            popupDateEditForm = new EditorsForms.PTDevxPopupDateEditForm(this);
            popupDateEditForm.validateDateTime = new EditorsForms.ValidateDateSelectedDelegate(ValidateDateTime);
            return popupDateEditForm;
        }

        public override string EditorTypeName => "PTDevxDateEdit";

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public PTDevxRepositoryItemDateEdit Properties
        {
            get
            {
                return base.Properties as PTDevxRepositoryItemDateEdit;
            }
        }

        protected internal bool ValidateDateTime(DateTime selectedDateTime)
        {
            if (mEvtaTroTraderService == null)
            {
                return true;
            }
            // Only the date part of the selection is compared, so any time on the server's today
            // passes.
            return AllowOldDates ? true : selectedDateTime.Date >= mEvtaTroTraderService.GetServerToday() ? true : false;
        }

        internal IEvtaTroTraderService EvtaTroTraderService
        {
            get
            {
                return mEvtaTroTraderService;
            }
            set
            {
                mEvtaTroTraderService = value;
                if (mEvtaTroTraderService != null)
                {
                    DateTime = mEvtaTroTraderService.GetServerTime();
                }
            }
        }
    }
}
