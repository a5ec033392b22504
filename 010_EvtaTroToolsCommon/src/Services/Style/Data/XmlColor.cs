/*
 * Serializable color. ToCLRColor rebuilds a named color from its name and any other color from its
 * ARGB values. FromCLRColor copies the channels, the name and the named flag, so a round trip
 * keeps the named form.
 */
using System.Drawing;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
  public class XmlColor
  {
    public int A { get; set; }
    public int R { get; set; }
    public int G { get; set; }
    public int B { get; set; }
    public string name { get; set; }
    public bool isNamedColor { get; set; }

    public Color ToCLRColor()
    {
      if (isNamedColor)
      {
        return Color.FromName(name);
      }

      return Color.FromArgb(A, R, G, B);
    }

    public static XmlColor FromCLRColor(Color color)
    {
      return new XmlColor()
      {
        A = color.A,
        R = color.R,
        B = color.B,
        G = color.G,
        isNamedColor = color.IsNamedColor,
        name = color.Name
      };
    }
  }
}
