// Stand-in for Telerik UI for WPF's StyleManager and themes: holds the application theme, applies no styles.
namespace Telerik.Windows.Controls
{
    public abstract class Theme { }

    public class VistaTheme : Theme { }

    public static class StyleManager
    {
        public static Theme ApplicationTheme { get; set; }
    }
}
