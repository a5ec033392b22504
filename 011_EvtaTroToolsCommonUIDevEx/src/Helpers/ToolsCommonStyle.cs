/*
 * Holds the XML-serializable DevExpress styling settings: whether to apply styles at all, the
 * look-and-feel choice and the disabled color. The XmlRoot name and XmlElement return the same
 * element name.
 */
using System.Drawing;
using System.Xml.Serialization;
using DevExpress.LookAndFeel;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    [XmlRoot("tools.common.devex")]
    public class ToolsCommonStyle : IStyle
    {
        public bool useDefaultLookAndFeel { get; set; }
        public LookAndFeelStyle lookAndFeelStyle { get; set; }
        public bool applyStyles { get; set; }
        public XmlColor defaultDisabledColor { get; set; }

        public string XmlElement
        {
            get
            {
                return "tools.common.devex";
            }
        }

        /// <summary>
        /// Defaults: styles applied, skin look and feel without the default look and feel, and a
        /// transparent disabled color.
        /// </summary>
        public void Reset()
        {
            applyStyles = true;
            useDefaultLookAndFeel = false;
            lookAndFeelStyle = LookAndFeelStyle.Skin;
            defaultDisabledColor = XmlColor.FromCLRColor(Color.Transparent);
        }
    }
}
