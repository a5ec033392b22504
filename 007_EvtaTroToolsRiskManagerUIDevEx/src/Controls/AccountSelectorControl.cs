/*
 * Designer half of the control: InitializeComponent places the office and customer LookUpEdits
 * side by side with a thin panel between them. It routes their EditValueChanged to the handlers
 * that raise OfficeValueChanged and CustomerValueChanged, and their VisibleChanged to
 * OnDropDownVisibleChanged, which resizes the combos through SetComboSizes.
 */
using System.ComponentModel;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using EvtaTro.Tools.RiskManager.View.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls
{
    partial class AccountSelectorControl : AccountSelectorControlBase
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// A 10 by 1 panel at (120, 8), in the gap between the two combos; the base class reaches
        /// it through Panel.
        /// </summary>
        private PanelControl PanelLine;
        private LookUpEdit cboCustomers;
        private LookUpEdit cboOffices;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.PanelLine = new DevExpress.XtraEditors.PanelControl();
            this.cboCustomers = new DevExpress.XtraEditors.LookUpEdit();
            this.cboOffices = new DevExpress.XtraEditors.LookUpEdit();
            ((System.ComponentModel.ISupportInitialize)(this.cboCustomers.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboOffices.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // PanelLine
            // 
            this.PanelLine.BackColor = System.Drawing.Color.Transparent;
            this.PanelLine.Location = new System.Drawing.Point(120, 8);
            this.PanelLine.Name = "PanelLine";
            this.PanelLine.Size = new System.Drawing.Size(10, 1);
            this.PanelLine.TabIndex = 1;
            // 
            // cboOffices
            // 
            this.cboOffices.Location = new System.Drawing.Point(0, 0);
            this.cboOffices.Name = "cboOffices";
            this.cboOffices.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboOffices.Size = new System.Drawing.Size(121, 21);
            this.cboOffices.EditValueChanged += new System.EventHandler(this.cboOffices_EditValueChanged);
            this.cboOffices.VisibleChanged += new System.EventHandler(this.OnDropDownVisibleChanged);
            this.cboOffices.TabIndex = 0;
            // 
            // cboCustomers
            // 
            this.cboCustomers.Location = new System.Drawing.Point(128, 0);
            this.cboCustomers.Name = "cboCustomers";
            this.cboCustomers.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboCustomers.Size = new System.Drawing.Size(104, 21);
            this.cboCustomers.EditValueChanged += new System.EventHandler(this.cboCustomers_EditValueChanged);
            this.cboCustomers.VisibleChanged += new System.EventHandler(this.OnDropDownVisibleChanged);
            this.cboCustomers.TabIndex = 2;
            // 
            // AccountSelectorControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.BackgroundImageLayout = ImageLayout.Zoom;
            this.Controls.Add(this.PanelLine);
            this.Controls.Add(this.cboOffices);
            this.Controls.Add(this.cboCustomers);
            this.Name = "AccountSelectorControl";
            this.Size = new System.Drawing.Size(232, 21);
            ((System.ComponentModel.ISupportInitialize)(this.cboCustomers.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboOffices.Properties)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
