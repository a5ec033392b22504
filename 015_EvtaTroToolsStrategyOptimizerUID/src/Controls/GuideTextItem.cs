/*
 * Shows a bold header label above a read-only, borderless memo and sizes the memo to fit its text
 * once, in the constructor; the control auto-sizes around its children.
 */
namespace EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls
{
    using System.Drawing;
    using DevExpress.Utils.Drawing;
    using DevExpress.XtraEditors.ViewInfo;

    public class GuideTextItem : System.Windows.Forms.UserControl
    {
        private System.ComponentModel.IContainer components;
        private DevExpress.XtraEditors.MemoEdit memText;
        private DevExpress.XtraEditors.LabelControl lblHeader;

        public GuideTextItem(string header, string text)
        {
            InitializeComponent();

            this.lblHeader.Text = header;
            this.memText.Text = text;

            ResizeMemoEdit();
        }

        /// <summary>
        /// Measures the memo's text height at the current text area width, converts that client
        /// height into outer bounds through the border painter, and applies the height if it
        /// differs.
        /// </summary>
        private void ResizeMemoEdit()
        {
            var mevi =(MemoEditViewInfo)(this.memText.GetViewInfo());
            var cache = new GraphicsCache(memText.CreateGraphics());      
            var height = mevi.CalcHeight(cache, mevi.MaskBoxRect.Width);
            var args = new DevExpress.Utils.Drawing.ObjectInfoArgs()
                           {
                               Bounds = new Rectangle(0, 0,
                                                      mevi.ClientRect.Width, height)
                           };
            var rectangle = mevi.BorderPainter.CalcBoundsByClientRectangle(args);
            cache.Dispose();
            if (rectangle.Height != this.memText.Height)
            {
                this.memText.Height = rectangle.Height;
            }
            // Widens on each call, so the single call from the constructor takes the designer
            // width from 252 to 262.
            this.memText.Width += 10;
        }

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
            this.memText = new DevExpress.XtraEditors.MemoEdit();
            this.lblHeader = new DevExpress.XtraEditors.LabelControl();
            ((System.ComponentModel.ISupportInitialize)(this.memText.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // memText
            // 
            this.memText.EditValue = "";
            this.memText.Location = new System.Drawing.Point(3, 23);
            this.memText.Margin = new System.Windows.Forms.Padding(0);
            this.memText.Name = "memText";
            this.memText.Properties.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            this.memText.Properties.AllowFocused = false;
            this.memText.Properties.Appearance.BackColor = System.Drawing.Color.White;
            this.memText.Properties.Appearance.Options.UseBackColor = true;
            this.memText.Properties.AppearanceReadOnly.BackColor = System.Drawing.Color.White;
            this.memText.Properties.AppearanceReadOnly.ForeColor = System.Drawing.Color.Black;
            this.memText.Properties.AppearanceReadOnly.Options.UseBackColor = true;
            this.memText.Properties.AppearanceReadOnly.Options.UseForeColor = true;
            this.memText.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.memText.Properties.ReadOnly = true;
            this.memText.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.memText.Size = new System.Drawing.Size(252, 43);
            this.memText.TabIndex = 4;
            this.memText.TabStop = false;
            // 
            // lblHeader
            // 
            this.lblHeader.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblHeader.Appearance.Options.UseFont = true;
            this.lblHeader.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.lblHeader.Location = new System.Drawing.Point(3, 3);
            this.lblHeader.Name = "lblHeader";
            this.lblHeader.Size = new System.Drawing.Size(251, 13);
            this.lblHeader.TabIndex = 3;
            this.lblHeader.Text = "lblStrategyViewHeader";
            // 
            // GuideTextItem
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.memText);
            this.Controls.Add(this.lblHeader);
            this.Name = "GuideTextItem";
            this.Size = new System.Drawing.Size(257, 66);
            ((System.ComponentModel.ISupportInitialize)(this.memText.Properties)).EndInit();
            this.ResumeLayout(false);
        }
        
    }
}
