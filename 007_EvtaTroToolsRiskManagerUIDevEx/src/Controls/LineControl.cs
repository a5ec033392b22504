/*
 * Draws a horizontal line through the vertical middle of a label with no text. The line is solid
 * or dashed and uses the control's ForeColor and LineWidth.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;
using System.Drawing;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls
{
    public class LineControl : LabelControl
    {
        #region Constructor

        public LineControl() : base()
        {
            Text = string.Empty;
            // With auto-sizing off, the control keeps its assigned size instead of being fitted to
            // the empty text.
            AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None;
            Dashed = false;
            LineWidth = 1;
        }

        #endregion

        #region Properties

        public float LineWidth { get; set; }
        public bool Dashed { get; set; }

        #endregion

        #region Override methods

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            int marginLeft = 0;
            int marginRight = Size.Width;
            // Integer division puts the line at the middle row of pixels. For example, height 9
            // gives y = 4.
            int yPos = Size.Height / 2;

            Pen pen = new Pen(ForeColor);
            pen.DashStyle = Dashed ? System.Drawing.Drawing2D.DashStyle.Dash : System.Drawing.Drawing2D.DashStyle.Solid;
            pen.Width = LineWidth;
            e.Graphics.DrawLine(pen, new Point(marginLeft, yPos), new Point(marginRight, yPos));
        }

        #endregion
    }
}
