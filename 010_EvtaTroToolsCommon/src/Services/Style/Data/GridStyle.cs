/*
 * Grid appearance stored under the "grid" element. It holds header and row fonts, and paired top
 * and bottom background colors for the header, even rows, odd rows and mouse-over highlight, plus
 * a color for empty space. Reset sets both fonts to 8.25-point regular Arial in named Black, and
 * gives each top and bottom pair the same values.
 */
using System.Drawing;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
  public class GridStyle : IStyle
  {
    public XmlFont fontHeader { get; set; }
    public XmlFont fontRow { get; set; }

    public XmlColor backColorHeaderTop { get; set; }
    public XmlColor backColorEvenRowTop { get; set; }
    public XmlColor backColorOddRowTop { get; set; }
    public XmlColor mouseOverHighlightColorTop { get; set; }

    public XmlColor backColorHeaderBottom { get; set; }
    public XmlColor backColorEvenRowBottom { get; set; }
    public XmlColor backColorOddRowBottom { get; set; }
    public XmlColor mouseOverHighlightColorBottom { get; set; }

    public XmlColor backColorEmpty { get; set; }

    public string XmlElement
    {
      get
      {
        return "grid";
      }
    }

    public void Reset()
    {
      // The font's color is kept in foreColor because XmlFont.ToCLRFont builds a Font from family,
      // size, style and unit only.
      fontHeader = new XmlFont()
      {
        fontFamily = "Arial",
        graphicsUnit = GraphicsUnit.Point,
        size = (float)8.25,
        style = FontStyle.Regular,
        foreColor = new XmlColor() { A = 255, name = "Black", isNamedColor = true }
      };

      fontRow = new XmlFont()
      {
        fontFamily = "Arial",
        graphicsUnit = GraphicsUnit.Point,
        size = (float)8.25,
        style = FontStyle.Regular,
        foreColor = new XmlColor() { A = 255, name = "Black", isNamedColor = true }
      };

      // These colors set isNamedColor false, so XmlColor.ToCLRColor builds them with
      // Color.FromArgb from the A, R, G and B values. Example: the header becomes ARGB 255, 240,
      // 238, 255.
      backColorHeaderTop = new XmlColor() { A = 255, R = 240, G = 238, B = 255, isNamedColor = false };
      backColorHeaderBottom = new XmlColor() { A = 255, R = 240, G = 238, B = 255, isNamedColor = false };

      backColorEvenRowTop = new XmlColor() { A = 255, R = 222, G = 250, B = 218, isNamedColor = false };
      backColorEvenRowBottom = new XmlColor() { A = 255, R = 222, G = 250, B = 218, isNamedColor = false };

      backColorOddRowTop = new XmlColor() { A = 255, R = 222, G = 255, B = 213, isNamedColor = false };
      backColorOddRowBottom = new XmlColor() { A = 255, R = 222, G = 255, B = 213, isNamedColor = false };

      mouseOverHighlightColorTop = new XmlColor() { A = 255, R = 100, G = 255, B = 139, isNamedColor = false };
      mouseOverHighlightColorBottom = new XmlColor() { A = 255, R = 100, G = 255, B = 139, isNamedColor = false };

      backColorEmpty = new XmlColor() { A = 255, name = "Control", isNamedColor = false };
    }
  }
}
