/*
 * Style section "tools.common" with two chart colors and a maximum font size. Reset sets the size
 * to 8.25 points and copies both colors from Color.Empty.
 */
using System.Drawing;
using System.Xml.Serialization;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
  [XmlRoot("tools.common")]
  public class ToolsCommonStyle : IStyle
  {
    public XmlColor chartColor1 { get; set; }
    public XmlColor chartColor2 { get; set; }
    public float maxFontSizeInPoints { get; set; }

    public string XmlElement
    {
      get { return "tools.common"; }
    }

    public void Reset()
    {
      maxFontSizeInPoints = 8.25F;
      chartColor1 = XmlColor.FromCLRColor(Color.Empty);
      chartColor2 = XmlColor.FromCLRColor(Color.Empty);
    }
  }
}
