// Stand-in for Telerik UI for WPF's RadProgressBar: a plain WPF progress bar.
namespace Telerik.Windows.Controls
{
    public class RadProgressBar : System.Windows.Controls.ProgressBar { }
}
