/*
 * Root style bound to the PTWorkspace element, holding the window and grid styles. Its empty
 * XmlElement makes StyleService deserialize it from the document root. The main font and color
 * come from the grid header font, so styles must be filled by Reset or deserialization before they
 * are read.
 */
using System.Xml.Serialization;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
  [XmlRoot("PTWorkspace")]
  public class CommonStyle : IStyle
  {
    public string XmlElement
    {
      get { return string.Empty; }
    }

    public Styles styles { get; set; }

    public System.Drawing.Font mainFont
    {
      get
      {
        return styles.grid.fontHeader.ToCLRFont();
      }
    }

    public XmlColor mainColor
    {
      get
      {
        return styles.grid.fontHeader.foreColor;
      }
    }

    public void Reset()
    {
      styles = new Styles();
      styles.window = new WindowStyle();
      styles.window.Reset();

      styles.grid = new GridStyle();
      styles.grid.Reset();
    }
  }
}
