namespace PTPresentation.Views
{
    using System.Windows;
    using System.Windows.Controls;

    using PTPresentation.ViewModels;

    /// <summary>
    /// Interaction logic for OrderConfirmationView.xaml
    /// </summary>
    public partial class OrderConfirmationView : UserControl
    {
        /// <summary>
        /// Constructs a new view.
        /// </summary>
        public OrderConfirmationView()
            : base()
        {
            // This view has no code-behind logic beyond loading its XAML.
            this.InitializeComponent();
        }

    }
}
