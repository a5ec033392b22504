/*
 * Loads three style objects from an IStyleService and applies them to DevExpress forms, user
 * controls and charts. The constructor creates the common style, the DevExpress tool style and the
 * general tool style, caps the grid header and row font sizes, and builds a StylerFactory from all
 * three. Each Apply method first checks that construction succeeded and that the DevExpress
 * style's applyStyles flag is set. It then styles the window itself and walks its control tree,
 * passing every control to the styler the factory returns for it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils.Drawing;
using DevExpress.XtraCharts;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Grid;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    public class StyleHelper
    {
        private readonly IStyleService m_StyleService;
        private readonly CommonStyle m_CommonStyle;
        private readonly ToolsCommonStyle m_ToolsCommonDevExStyle;
        /// <summary>
        /// Different type from m_ToolsCommonDevExStyle despite the same short name; it supplies
        /// maxFontSizeInPoints and is passed to the factory.
        /// </summary>
        private readonly global::EvtaTro.Tools.Common.Services.Style.Data.ToolsCommonStyle m_ToolsCommonStyle;
        private readonly bool m_CommonStyleCreated;
        private readonly StylerFactory m_StylerFactory;

        public StyleHelper(IStyleService styleService)
        {
            m_StyleService = styleService;
            // Any failure while loading the styles is logged and swallowed; m_CommonStyleCreated
            // stays false, so ApplyStyles and ApplyStyleToChart do nothing.
            try
            {
                m_CommonStyle = m_StyleService.CreateStyle<CommonStyle>();
                m_ToolsCommonDevExStyle = m_StyleService.CreateStyle<ToolsCommonStyle>();
                m_ToolsCommonStyle = m_StyleService.CreateStyle<global::EvtaTro.Tools.Common.Services.Style.Data.ToolsCommonStyle>();
                // Changes the loaded CommonStyle fonts in place, before the factory and any styler
                // receive the style.
                ApplyCommonStyleFontPatch();
                m_StylerFactory = new StylerFactory(m_CommonStyle, m_ToolsCommonStyle, m_ToolsCommonDevExStyle);
                m_CommonStyleCreated = true;
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log(e);
            }
        }

        public CommonStyle CommonStyle
        {
            get { return m_CommonStyle; }
        }

        public void ApplyStyles(XtraUserControl control)
        {
            if (!CanApplyStyles())
            {
                return;
            }

            // The static default disabled color is set only on this user control path; the form
            // overload does not touch it.
            BackgroundPaintHelper.DefaultDisabledColor = m_ToolsCommonDevExStyle.defaultDisabledColor.ToCLRColor();
            ApplyWindowStyle(control);
            // The window gets its colors and font first, then every nested control is styled.
            ApplyControlStyles(control.Controls);
        }

        public void ApplyStyleToChart(ChartControl chartControl)
        {
            if (!CanApplyStyles())
            {
                return;
            }

            // The chart is styled on its own, not as part of a control tree walk.
            m_StylerFactory.CreateStyler(chartControl).ApplyStyle(chartControl);
        }

        public void ApplyStyles(XtraForm form)
        {
            if (!CanApplyStyles())
            {
                return;
            }

            ApplyWindowStyle(form);
            ApplyControlStyles(form.Controls);
        }

        private void ApplyWindowStyle(Control control)
        {
            control.BackColor = m_CommonStyle.styles.window.backColor.ToCLRColor();
            control.Font = m_CommonStyle.styles.window.font.ToCLRFont();
            control.ForeColor = m_CommonStyle.styles.window.font.foreColor.ToCLRColor();
        }

        /// <summary>
        /// Depth-first: each control is styled before its children, so every control in the tree
        /// reaches the factory.
        /// </summary>
        private void ApplyControlStyles(Control.ControlCollection controls)
        {
            foreach (Control control in controls)
            {
                ApplyStyleToControl(control);
                ApplyControlStyles(control.Controls);
            }
        }

        private void ApplyStyleToControl(Control control)
        {
            m_StylerFactory.CreateStyler(control).ApplyStyle(control);
        }

        private void ApplyCommonStyleFontPatch()
        {
            ApplyCommonStyleFontPatch(m_CommonStyle.styles.grid.fontHeader);
            ApplyCommonStyleFontPatch(m_CommonStyle.styles.grid.fontRow);
        }

        /// <summary>
        /// Compares the font's size converted to points with the cap. Example: with a cap of 10 and
        /// a 12 pt font, size becomes 10 and the unit Point, so the new size is read as points.
        /// </summary>
        private void ApplyCommonStyleFontPatch(XmlFont font)
        {
            if (font.ToCLRFont().SizeInPoints > m_ToolsCommonStyle.maxFontSizeInPoints)
            {
                font.size = m_ToolsCommonStyle.maxFontSizeInPoints;
                font.graphicsUnit = GraphicsUnit.Point;
            }
        }

        /// <summary>
        /// False when loading failed in the constructor; otherwise the configured applyStyles flag
        /// decides.
        /// </summary>
        private bool CanApplyStyles()
        {
            if (!m_CommonStyleCreated)
            {
                return false;
            }

            return m_ToolsCommonDevExStyle.applyStyles;
        }
    }
}
