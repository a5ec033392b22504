/*
 * Window appearance under the "window" element, holding a font and a back color. Reset gives a
 * Microsoft Sans Serif 8.25 font in named ControlText on the named Control color.
 */
namespace EvtaTro.Tools.Common.Services.Style.Data
{
  public class WindowStyle : IStyle
  {
    public XmlFont font { get; set; }
    public XmlColor backColor { get; set; }

    private bool minimizeBox { get; set; }
    private bool maximizeBox { get; set; }
    private bool useLookAndFeel { get; set; }
    private bool toolBorder { get; set; }

    public string XmlElement
    {
      get { return "window"; }
    }

    public void Reset()
    {
      // graphicsUnit and style are not set here, so they keep their enum defaults,
      // GraphicsUnit.World and FontStyle.Regular.
      font = new XmlFont()
      {
        fontFamily = "Microsoft Sans Serif",
        foreColor = new XmlColor() { A = 255, name = "ControlText", isNamedColor = true },
        size = (float)8.25,
      };
      // isNamedColor is true, so ToCLRColor resolves this color by name and the R, G and B values
      // are not used.
      backColor = new XmlColor() { A = 255, R = 236, G = 233, B = 216, name = "Control", isNamedColor = true };

    }
  }
}
