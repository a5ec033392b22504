/*
 * Builds one instance of each styler and gives each the same three style objects. For a given
 * control it returns the first registered styler whose ControlType accepts that control, falling
 * back to the default styler. Registration order therefore decides precedence: a styler listed
 * earlier wins over later ones that also match, and DefaultStyler is added last.
 */
using EvtaTro.Tools.Common.Services.Style.Data;
using System.Collections.Generic;
using System.Linq;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    internal class StylerFactory
    {
        //Fields
        private readonly IStyler m_DefaultStyler;
        private readonly IList<IStyler> m_Stylers = new List<IStyler>();

        private readonly EvtaTro.Tools.Common.Services.Style.Data.CommonStyle m_CommonStyle;
        private readonly ToolsCommonStyle m_ToolsCommonDevExStyle;
        private readonly EvtaTro.Tools.Common.Services.Style.Data.ToolsCommonStyle m_ToolsCommonStyle;

        public StylerFactory(
            EvtaTro.Tools.Common.Services.Style.Data.CommonStyle commonStyle, 
            EvtaTro.Tools.Common.Services.Style.Data.ToolsCommonStyle toolsCommonStyle, 
            ToolsCommonStyle toolsCommonDevExStyle)
        {
            m_CommonStyle = commonStyle;
            m_ToolsCommonStyle = toolsCommonStyle;
            m_ToolsCommonDevExStyle = toolsCommonDevExStyle;

            RegisterStyler<LabelStyler>();
            RegisterStyler<GroupStyler>();
            RegisterStyler<PanelStyler>();
            RegisterStyler<GridStyler>();
            RegisterStyler<RadioStyler>();
            RegisterStyler<TabStyler>();
            RegisterStyler<ChartStyler>();
            RegisterStyler<ButtonStyler>();
            RegisterStyler<CheckStyler>();

            //Register the default styler
            m_DefaultStyler = new DefaultStyler();
            // Because the default is in the list, the search returns it only when its ControlType
            // matches and no earlier styler did.
            RegisterStyler(m_DefaultStyler);
        }

        private void RegisterStyler(IStyler styler)
        {
            styler.CommonStyle = m_CommonStyle;
            styler.ToolsCommonDevExStyle = m_ToolsCommonDevExStyle;
            styler.ToolsCommonStyle = m_ToolsCommonStyle;

            m_Stylers.Add(styler);
        }

        private void RegisterStyler<TStyler>() where TStyler : IStyler
        {
            // Activator.CreateInstance needs each styler to have a public parameterless
            // constructor.
            TStyler styler = (TStyler)System.Activator.CreateInstance(typeof(TStyler));
            RegisterStyler(styler);
        }

        public IStyler CreateStyler(object o)
        {
            // A null object matches no styler, since IsInstanceOfType returns false for null, so
            // it gets the default.
            IStyler styler = m_Stylers.Where(s => s.ControlType.IsInstanceOfType(o)).FirstOrDefault();

            if(styler == null)
                return m_DefaultStyler;

            return styler;
        }
    }
}
