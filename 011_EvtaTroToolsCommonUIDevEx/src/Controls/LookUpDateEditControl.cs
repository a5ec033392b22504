/*
 * Extends the date edit control with a lookup editor and shows only the editor chosen by EditMode.
 * Changes in either editor are reported through one EditValueChanged event whose arguments name
 * the editor that changed. A mode set before this control or its form has a window handle is only
 * stored, and the Load handler applies it. Later changes are applied at once and are marshalled to
 * the UI thread when needed.
 */
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common.UI.Data;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public partial class LookUpDateEditControl
        : DateEditControl
    {
        private LookUpDateEditMode m_EditMode;

        private delegate void SetVisibleEditControlDelegate(LookUpDateEditMode editMode);

        public LookUpDateEditControl()
            : this(LookUpDateEditMode.LookUpEdit)
        {
        }

        public LookUpDateEditControl(LookUpDateEditMode initialEditMode)
            : base()
        {
            // The base constructor has already created dtDate, and this call adds cboDate, so the
            // handler below can attach to dtDate.
            InitializeComponent();
            m_EditMode = initialEditMode;
            dtDate.EditValueChanged += new EventHandler(dtDate_EditValueChanged);
        }

        public event EventHandler<LookUpDateEventArgs> EditValueChanged;

        public LookUpEdit LookUpEdit
        {
            get
            {
                return cboDate;
            }
        }

        public LookUpDateEditMode EditMode
        {
            get
            {
                return m_EditMode;
            }
            set
            {
                m_EditMode = value;
                SetVisibleEditControl(m_EditMode);
            }
        }

        /// <summary>
        /// Setting the size applies it to both editors so switching modes keeps the layout, while
        /// reading returns the date editor's size.
        /// </summary>
        public override Size EditorSize
        {
            get
            {
                return dtDate.Size;
            }
            set
            {
                dtDate.Size = value;
                cboDate.Size = value;
            }
        }

        protected virtual void RaiseEditValueChanged(LookUpDateEventArgs e)
        {
            // Copying the delegate to a local keeps the null check and the call on the same
            // handler list.
            var eHandler = EditValueChanged;

            if (eHandler != null)
                eHandler(this, e);
        }

        protected void RaiseEditValueChanged(LookUpDateEditMode mode)
        {
            RaiseEditValueChanged(new LookUpDateEventArgs(mode));
        }

        #region Event Handlers

        private void LookUpDateEditControl_Load(object sender, EventArgs e)
        {
            SetVisibleEditControl(m_EditMode);
        }

        private void cboDate_EditValueChanged(object sender, EventArgs e)
        {
            RaiseEditValueChanged(LookUpDateEditMode.LookUpEdit);
        }

        private void dtDate_EditValueChanged(object sender, EventArgs e)
        {
            RaiseEditValueChanged(LookUpDateEditMode.DateEdit);
        }

        #endregion Event Handlers

        void SetVisibleEditControl(LookUpDateEditMode editMode)
        {
            var eForm = FindForm();
            // Returns before any handle exists, and the stored mode is applied by the Load handler
            // instead.
            if (IsDisposed || !(IsHandleCreated || eForm != null && eForm.IsHandleCreated))
                return;

            if (InvokeRequired)
                Invoke(new SetVisibleEditControlDelegate(SetVisibleEditControlCore), editMode);
            else
                SetVisibleEditControlCore(editMode);
        }

        void SetVisibleEditControlCore(LookUpDateEditMode editMode)
        {
            // Every BaseEdit child is hidden and disabled first, so a mode matching neither case
            // leaves no editor shown.
            foreach (Control eControl in Controls)
            {
                if (eControl is BaseEdit)
                {
                    eControl.Visible = false;
                    eControl.Enabled = false;
                }
            }

            BaseEdit eVisibleEdit = null;

            switch (editMode)
            {
                case LookUpDateEditMode.LookUpEdit:
                    eVisibleEdit = cboDate;
                    break;
                case LookUpDateEditMode.DateEdit:
                    eVisibleEdit = dtDate;
                    break;
            }

            if(eVisibleEdit != null)
            {
                eVisibleEdit.Visible = true;
                eVisibleEdit.Enabled = true;
            }
        }
    }
}
