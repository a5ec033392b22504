/*
 * Base for the per-control stylers. The three style objects are passed in through public setters
 * and must be assigned before ApplyStyle runs, because every helper reads them. ApplyStyle filters
 * by the type argument and forwards matching controls to the subclass's ApplyStyleCore, and
 * ControlType reports which type that is. Subclasses share helpers for look and feel and
 * appearance colors, and two style controllers that are created on first use and then reused by
 * that styler instance.
 */
using System;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    abstract class Styler<T> : IStyler
    {
        private StyleController m_MainStyleController;
        private StyleController m_BasicStyleController;
        private CommonStyle m_CommonStyle;
        private ToolsCommonStyle m_ToolsCommonDevExStyle;
        private global::EvtaTro.Tools.Common.Services.Style.Data.ToolsCommonStyle m_ToolsCommonStyle;
        
        /// <summary>
        /// Apply Style to a given control.
        /// </summary>
        /// <param name="control"></param>
        public void ApplyStyle(object control)
        {
            // Objects of any other type, including null, are ignored without error.
            if (!(control is T))
            {
                return;
            }

            ApplyStyleCore((T)control);
        }

        /// <summary>
        /// Public setter with protected getter: written from outside, read only by subclasses.
        /// </summary>
        public CommonStyle CommonStyle
        {
            protected get { return m_CommonStyle; }
            set { m_CommonStyle = value; }
        }

        public ToolsCommonStyle ToolsCommonDevExStyle
        {
            protected get { return m_ToolsCommonDevExStyle; }
            set { m_ToolsCommonDevExStyle = value; }
        }

        public global::EvtaTro.Tools.Common.Services.Style.Data.ToolsCommonStyle ToolsCommonStyle
        {
            protected get { return m_ToolsCommonStyle; }
            set { m_ToolsCommonStyle = value; }
        }

        /// <summary>
        /// Lets a caller see which control type this styler handles.
        /// </summary>
        public Type ControlType
        {
            get
            {
                return typeof(T);
            }
        }

        protected abstract void ApplyStyleCore(T control);

        /// <summary>
        /// Created on first access from the current CommonStyle and reused afterwards, so every
        /// control this styler instance styles shares one controller.
        /// </summary>
        protected StyleController MainStyleController
        {
            get
            {
                if (m_MainStyleController == null)
                {
                    m_MainStyleController = CreateMainStyleController();
                }

                return m_MainStyleController;
            }
        }

        /// <summary>
        /// Same lazy creation; the basic controller carries font and text color but no background.
        /// </summary>
        protected StyleController BasicStyleController
        {
            get
            {
                if (m_BasicStyleController == null)
                {
                    m_BasicStyleController = CreateBasicStyleController();
                }

                return m_BasicStyleController;
            }
        }

        /// <summary>
        /// UseDefaultLookAndFeel and Style come from the DevExpress tool style, so
        /// ToolsCommonDevExStyle must be set before this is called.
        /// </summary>
        protected void SetLookAndFeel(ISupportLookAndFeel supportLookAndFeel, bool useWindowsXPTheme)
        {
            supportLookAndFeel.LookAndFeel.UseDefaultLookAndFeel = m_ToolsCommonDevExStyle.useDefaultLookAndFeel;
            supportLookAndFeel.LookAndFeel.UseWindowsXPTheme = useWindowsXPTheme;
            supportLookAndFeel.LookAndFeel.Style = m_ToolsCommonDevExStyle.lookAndFeelStyle;
        }

        /// <summary>
        /// Only back and fore color have their Use flags set here; the font is assigned without
        /// setting UseFont.
        /// </summary>
        protected void ApplyStyleToAppearance(AppearanceObject appearance)
        {
            appearance.BackColor = m_CommonStyle.styles.window.backColor.ToCLRColor();
            appearance.Options.UseBackColor = true;
            appearance.Font = m_CommonStyle.styles.window.font.ToCLRFont();
            appearance.ForeColor = m_CommonStyle.styles.window.font.foreColor.ToCLRColor();
            appearance.Options.UseForeColor = true;
        }

        private StyleController CreateMainStyleController()
        {
            StyleController controller = new StyleController();
            ApplyStyleToAppearance(controller.Appearance);
            return controller;
        }

        private StyleController CreateBasicStyleController()
        {
            // Appearance and AppearanceDropDown both get the window font, with UseFont on, and the
            // window text color; neither gets a back color.
            return new StyleController
                {
                    Appearance =
                        {
                            Options =
                                {
                                    UseFont = true
                                },
                            Font = m_CommonStyle.styles.window.font.ToCLRFont(),
                            ForeColor = m_CommonStyle.styles.window.font.foreColor.ToCLRColor()
                        },
                    AppearanceDropDown =
                        {
                            Options =
                                {
                                    UseFont = true
                                },
                            Font = m_CommonStyle.styles.window.font.ToCLRFont(),
                            ForeColor = m_CommonStyle.styles.window.font.foreColor.ToCLRColor()
                        }
                };
        }
    }
}
