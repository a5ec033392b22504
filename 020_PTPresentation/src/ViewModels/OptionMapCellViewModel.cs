using System;
using System.Windows.Input;
using FxBPricesInterfaces;
using Models;

namespace PTPresentation.ViewModels
{
    public class OptionMapCellViewModel : ViewModel
    {
        public event EventHandler CellButtonClick;
        private Util.RelayCommand _clickCmd;

        /// <summary>
        /// Cells start 140 wide with an empty offset text; the other texts start unset.
        /// </summary>
        public OptionMapCellViewModel()
        {
            Width = 140;
            LeftOffsetText = "";
        }

        public string Title
        {
            get { return (string) GetValue(nameof(Title)); }
            set { SetValue(nameof(Title), value);}
        }

        public string MainText
        {
            get { return (string) GetValue(nameof(MainText));}
            set { SetValue(nameof(MainText), value);}
        }

        public string L1Text
        {
            get { return (string) GetValue(nameof(L1Text));}
            set { SetValue(nameof(L1Text), value);}
        }

        public string LeftOffsetText
        {
            get { return (string) GetValue(nameof(LeftOffsetText));}
            set { SetValue(nameof(LeftOffsetText), value);}
        }
        public string L2Text
        {
            get { return (string) GetValue(nameof(L2Text));}
            set { SetValue(nameof(L2Text), value);}
        }

        public int Width
        {
            get { return (int) GetValue(nameof(Width));}
            set { SetValue(nameof(Width), value);}
        }

        public IOptionQuote OptionQuote
        {
            get { return (IOptionQuote) GetValue(nameof(OptionQuote));}
            set { SetValue(nameof(OptionQuote), value);}
        }

        /// <summary>
        /// A second quote held alongside OptionQuote, for cells built from two legs.
        /// </summary>
        public IOptionQuote OptionQuoteLeg2
        {
            get { return (IOptionQuote)GetValue(nameof(OptionQuoteLeg2)); }
            set { SetValue(nameof(OptionQuoteLeg2), value); }
        }

        public IQuote MainQuote
        {
            get { return (IQuote) GetValue(nameof(MainQuote));}
            set { SetValue(nameof(MainQuote), value);}
        }

        /// <summary>
        /// The command parameter is ignored. Subscribers receive this cell as sender and empty
        /// event args.
        /// </summary>
        private void DoClick(object parameter)
        {
            CellButtonClick?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// The command is created on first read and then reused, so every binding shares one
        /// instance.
        /// </summary>
        public ICommand ClickCmd
        {
            get {
                if (_clickCmd == null)
                    _clickCmd = new Util.RelayCommand(o => DoClick(o));
                return _clickCmd;
            }
        }
    }
}
