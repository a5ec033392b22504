/*
 * Style settings for the margin calculator, read and written as XML under the element
 * tools.marginCalculator, which XmlElement also returns. Reset sets both margin border colours to
 * light grey.
 */
using System.Drawing;
using System.Xml.Serialization;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.MarginCalculator.View
{
    [XmlRoot("tools.marginCalculator")]
    public class MarginCalculatorStyle : IStyle
    {
        public XmlColor marginBorderColor1 { get; set; }
        public XmlColor marginBorderColor2 { get; set; }
        public string XmlElement
        {
            get
            {
                return "tools.marginCalculator";
            }
        }
        public void Reset()
        {
            marginBorderColor1 = XmlColor.FromCLRColor(Color.LightGray);
            marginBorderColor2 = XmlColor.FromCLRColor(Color.LightGray);
        }
    }
}
