/*
 * Row view whose constructor only loads its XAML. Each instance also creates a public Windows
 * Forms NumericUpDown, and a helper turns a WPF colour into the System.Drawing colour type that
 * Windows Forms controls use.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media;
using System.ComponentModel;
using System.Windows.Forms.Integration;
using System.Windows.Forms;

namespace PTPresentation.Views
{
    /// <summary>
    /// Interaction logic for MultilegAnalyticsRowView.xaml
    /// </summary>
    public partial class MultilegAnalyticsRowView : System.Windows.Controls.UserControl
    {

        #region Const and private fields

        /// <summary>
        /// Upper bound of two billion held as a decimal, just under Int32.MaxValue (2,147,483,647).
        /// </summary>
        protected const decimal MAX_VALUE = 2000000000m;
        private delegate void InitializeControlsDelegate();
        private delegate void UpdateControlsDelegate(PropertyChangedEventArgs e);

        public NumericUpDown strikeUpDownControl = new NumericUpDown();

        private const int UpDownControlWidth = 70;

        #endregion Const and private fields

        #region Constructors

        /// <summary>
        /// Constructor that creates the UI.
        /// </summary>
        public MultilegAnalyticsRowView()
        {
            InitializeComponent();
        }

        #endregion Constructors

        #region Private methods

        /// <summary>
        /// Copies alpha, red, green and blue one by one, widening each byte to int. For example,
        /// WPF (255, 10, 20, 30) becomes the System.Drawing colour with the same ARGB values.
        /// </summary>
        private System.Drawing.Color GetDrawingColor(Color foreColor)
        {
            return System.Drawing.Color.FromArgb((int)foreColor.A, (int)foreColor.R, (int)foreColor.G, (int)foreColor.B);
        }

        #endregion Private methods
    }
}
