/*
 * Backs one rectangle drawn over the option map. It holds the rectangle's position, size and fill,
 * and the option quote and position it stands for. A click through ClickCmd raises
 * OverlayButtonClick with the overlay as sender. CanExecuteCustomCommand allows a routed command
 * only when it comes from a WPF control.
 */
using System;
using System.Windows.Input;
using System.Windows.Media;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;

namespace PTPresentation.ViewModels
{
    public class OptionMapOverlayViewModel : ViewModel
    {
        public event EventHandler OverlayButtonClick;
        private Util.RelayCommand _clickCmd;

        /// <summary>
        /// After construction the overlay sits at 0,0 with zero height and width and a steel blue
        /// fill, so it takes up no space until a size is assigned.
        /// </summary>
        public OptionMapOverlayViewModel()
        {
            Width = 140d;
            Fill = new SolidColorBrush(Colors.SteelBlue);
            XPos = 0d;
            YPos = 0d;
            Height = 0d;
            Width = 0d;
        }

        /// <summary>
        /// CanExecute is true only when the routed event's source is a
        /// System.Windows.Controls.Control. Any other source, such as a plain visual or a content
        /// element, disables the command.
        /// </summary>
        public void CanExecuteCustomCommand(object sender, CanExecuteRoutedEventArgs e)
        {
            if (e.Source is System.Windows.Controls.Control)
            {
                e.CanExecute = true;
            }
            else
            {
                e.CanExecute = false;
            }
        }

        public double XPos
        {
            get { return (double)GetValue(nameof(XPos)); }
            set { SetValue(nameof(XPos), value); }
        }

        public double YPos
        {
            get { return (double)GetValue(nameof(YPos)); }
            set { SetValue(nameof(YPos), value); }
        }

        public double Width
        {
            get { return (double)GetValue(nameof(Width)); }
            set { SetValue(nameof(Width), value); }
        }

        public double Height
        {
            get { return (double)GetValue(nameof(Height)); }
            set { SetValue(nameof(Height), value); }
        }

        public Brush Fill
        {
            get { return (Brush)GetValue(nameof(Fill)); }
            set { SetValue(nameof(Fill), value); }
        }

        public IOptionQuote Quote
        {
            get { return (IOptionQuote)GetValue(nameof(Quote)); }
            set { SetValue(nameof(Quote), value); }
        }

        public IBTPosition Position
        {
            get { return (IBTPosition)GetValue(nameof(Position)); }
            set { SetValue(nameof(Position), value); }
        }

        /// <summary>
        /// The command parameter is ignored. Each click raises OverlayButtonClick with this overlay
        /// as sender and new, empty args.
        /// </summary>
        private void DoClick(object parameter)
        {
            OverlayButtonClick?.Invoke(this, new EventArgs() );
        }

        /// <summary>
        /// Lazily creates the relay command once and returns the same instance on every later read.
        /// </summary>
        public ICommand ClickCmd
        {
            get
            {
                if (_clickCmd == null )
                    _clickCmd = new Util.RelayCommand(o => DoClick(o));
                return _clickCmd;
            }
        }

        public void ExecutedCustomCommand(object sender, ExecutedRoutedEventArgs e)
        {
        }
    }
}
