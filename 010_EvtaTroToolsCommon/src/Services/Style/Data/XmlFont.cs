/*
 * Serializable font description. ToCLRFont builds a new GDI+ Font from family, size, style and
 * unit on each call, and foreColor travels separately because Font has no color.
 */
using System.Drawing;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
  public class XmlFont
  {
    public string fontFamily { get; set; }
    public GraphicsUnit graphicsUnit { get; set; }
    public float size { get; set; }
    public FontStyle style { get; set; }
    public XmlColor foreColor { get; set; }

    public Font ToCLRFont()
    {
      return new Font(fontFamily, size, style, graphicsUnit);
    }
  }
}
