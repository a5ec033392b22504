namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
   partial class DateEditControl
   {
      private System.ComponentModel.IContainer components = null;

      protected override void Dispose(bool disposing)
      {
         if (disposing && (components != null))
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      private void InitializeComponent()
      {
         this.dtDate = new PTDevxDateEdit();
         ((System.ComponentModel.ISupportInitialize)(this.dtDate.Properties.VistaTimeProperties)).BeginInit();
         ((System.ComponentModel.ISupportInitialize)(this.dtDate.Properties)).BeginInit();
         this.SuspendLayout();
         // 
         // dtDate
         // 
         this.dtDate.EditValue = null;
         this.dtDate.Location = new System.Drawing.Point(3, 3);
         this.dtDate.Name = "dtDate";
         this.dtDate.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
         this.dtDate.Properties.VistaTimeProperties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
         this.dtDate.Size = new System.Drawing.Size(100, 20);
         this.dtDate.TabIndex = 0;
         // 
         // DateEditControl
         // 
         this.Appearance.BackColor = System.Drawing.Color.Transparent;
         this.Appearance.Options.UseBackColor = true;
         this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.Controls.Add(this.dtDate);
         this.Name = "DateEditControl";
         this.Size = new System.Drawing.Size(128, 25);
         ((System.ComponentModel.ISupportInitialize)(this.dtDate.Properties.VistaTimeProperties)).EndInit();
         ((System.ComponentModel.ISupportInitialize)(this.dtDate.Properties)).EndInit();
         this.ResumeLayout(false);
      }

      protected PTDevxDateEdit dtDate;
   }
}
