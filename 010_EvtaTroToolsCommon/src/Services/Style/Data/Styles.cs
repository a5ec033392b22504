/*
 * Groups the window and grid styles inside CommonStyle's styles element.
 */
namespace EvtaTro.Tools.Common.Services.Style.Data
{
  public class Styles
  {
    public WindowStyle window { get; set; }

    public GridStyle grid { get; set; }
  }
}
