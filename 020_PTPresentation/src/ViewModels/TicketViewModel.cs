/*
 * Backs an order ticket made of a cash tab, an options tab, a multileg options tab and an accounts
 * selector. Each of these is a child view model created once per ticket and exposed through a
 * getter-only property. Ticket-level state, such as the selected product, tab visibility, status
 * text, selected tab and a few flags, is kept in the base class store through GetValue and
 * SetValue under the property's own name. The getters cast the stored object back to the declared
 * type. The view calls the On... methods, which relay user actions as plain EventHandler events
 * with empty EventArgs. They fire only when a handler is attached and the matching tab allows the
 * action or, for the multileg notifications, a strategy is chosen.
 */
using System;

using FX = EvtaTro.ProTrader.Model.Interfaces;
using BIF = BridgeTraderInterfaces;
using FPI = FxBPricesInterfaces;

using BridgeTraderInterfaces;

using CybeBex.Strings;
using Models;

namespace PTPresentation.ViewModels
{   
    public class TicketViewModel : ViewModel
    {
        /// <summary>
        /// Built in the constructor rather than here because it needs the initial strike; the
        /// multileg tab below gets the same value.
        /// </summary>
        private OrderTicketOptionsTabViewModel optionsTabViewModel;
        private OrderTicketMultilegOptionsTabViewModel multilegOptionsTabViewModel;
        /// <summary>
        /// The accounts selector and cash tab take no arguments, so field initialisers build them,
        /// and these run before the constructor body.
        /// </summary>
        private AccountsSelectorViewModel accountsSelectorViewModel = new AccountsSelectorViewModel();
        private OrderTicketCashTabViewModel cashTabViewModel = new OrderTicketCashTabViewModel();

        public event EventHandler CashOptionsTabSelectionChanged;
        public event EventHandler ProductSelectionChanged;
        public event EventHandler CashSellButtonClick;
        public event EventHandler CashBuyButtonClick;
        public event EventHandler OptionsSellButtonClick;
        public event EventHandler StrategyChanged;
        public event EventHandler OrderTicketChanged;
        public event EventHandler DealableRequestChanged;
        public event EventHandler PriceInTypeChanged;
        public event EventHandler OptionsBuyButtonClick;
        public event EventHandler ScrollChanged;
        public event EventHandler MultilegSellButtonClick;
        public event EventHandler MultilegBuyButtonClick;
        public event EventHandler MultilegDepthSellClick;
        public event EventHandler MultilegDepthBuyClick;
        public event EventHandler MultilegDepthBuySellClick;

        /// <summary>
        /// Builds the two strike-dependent tabs first, then seeds every stored value except
        /// ScrollExtentHeight so the casting getters have something to read. A new ticket therefore
        /// opens on the cash tab with all three tabs visible, the product box enabled and no
        /// product chosen.
        /// </summary>
        public TicketViewModel(decimal initialOptionStrike)
        {
            optionsTabViewModel = new OrderTicketOptionsTabViewModel(initialOptionStrike);
            multilegOptionsTabViewModel = new OrderTicketMultilegOptionsTabViewModel(initialOptionStrike);
            SetLanguage();

            IsProductComboBoxEnabled = true;
            // -1 is the selector convention for no selection, so no product counts as chosen until
            // one is picked.
            ProductSelectedIndex = -1;
            Status = string.Empty;
            IsCashTabVisible = true;
            IsOptionsTabVisible = true;
            IsMultilegOptionsTabVisible = true;
            SelectedTab = Tabs.Cash;
            // A ticket starts as a non-CFD, open-operation ticket; both flags change only when a
            // caller sets them.
            IsCFD = false;
            IsTicketOpenOperation = true;

            IsScrollBarVisbilityAuto = true;
        }

        void SetLanguage()
        {
        }

        // Cash Tab...
        public void OnCashBuyButtonClicked()
        {
            // The event fires only when a subscriber exists and the cash tab currently enables its
            // buy button, so a click arriving while the button is disabled is dropped without
            // notice. The sell relay below mirrors this with the sell flag.
            if (CashBuyButtonClick != null && cashTabViewModel.IsBuyButtonEnabled)
            {
                CashBuyButtonClick(this, new EventArgs());
            }
        }

        public void OnCashSellButtonClicked()
        {
            if (CashSellButtonClick != null && cashTabViewModel.IsSellButtonEnabled)
            {
                CashSellButtonClick(this, new EventArgs());
            }
        }

        /// <summary>
        /// There is no setter, so the same child object is returned for the life of the ticket.
        /// </summary>
        public AccountsSelectorViewModel AccountsSelector
        {
            get
            {
                return accountsSelectorViewModel;
            }
        }

        public OrderTicketCashTabViewModel CashTab 
        {
            get
            {
                return cashTabViewModel;
            }
        }

        /// <summary>
        /// The store key is the string literal matching the property name, and the getter casts the
        /// stored object to int. Renaming the property therefore needs the same change to the
        /// literal, and the constructor seeds the value with -1 before any read.
        /// </summary>
        public int ProductSelectedIndex
        {
            get
            {
                return (int)GetValue("ProductSelectedIndex");
            }
            set
            {
                SetValue("ProductSelectedIndex", value);
            }
        }

        public bool IsProductComboBoxEnabled
        {
            get
            {
                return (bool)GetValue("IsProductComboBoxEnabled");
            }
            set
            {
                SetValue("IsProductComboBoxEnabled", value);
            }
        }

        public bool IsCashTabVisible
        {
            get
            {
                return (bool)GetValue("IsCashTabVisible");
            }
            set
            {
                SetValue("IsCashTabVisible", value);
            }
        }

        public bool IsOptionsTabVisible
        {
            get
            {
                return (bool)GetValue("IsOptionsTabVisible");
            }
            set
            {
                SetValue("IsOptionsTabVisible", value);
            }
        }

        public bool IsMultilegOptionsTabVisible
        {
            get
            {
                return (bool)GetValue("IsMultilegOptionsTabVisible");
            }
            set
            {
                SetValue("IsMultilegOptionsTabVisible", value);
            }
        }

        public string Status
        {
            get
            {
                return (string)GetValue("Status");
            }
            set
            {
                SetValue("Status", value);
            }
        }

        /// <summary>
        /// The stored object is cast back to Tabs. Because several Tabs names share a value,
        /// comparing against an alias such as Tabs.CashTab gives the same result as comparing
        /// against Tabs.Cash.
        /// </summary>
        public Tabs SelectedTab
        {
            get
            {
                return (Tabs)GetValue("SelectedTab");
            }
            set
            {
                SetValue("SelectedTab", value);
            }
        }

        public bool IsCFD
        {
            get
            {
                return (bool)GetValue("IsCFD");
            }
            set
            {
                SetValue("IsCFD", value);
            }
        }

        public bool IsTicketOpenOperation
        {
            get
            {
                return (bool)GetValue("IsTicketOpenOperation");
            }
            set
            {
                SetValue("IsTicketOpenOperation", value);
            }
        }    

        /// <summary>
        /// Unlike the buy and sell relays, this raises its event with no enabled check for any tab
        /// change the view reports.
        /// </summary>
        public void OnTabSelectionChanged()
        {
            if (CashOptionsTabSelectionChanged != null)
            {
                CashOptionsTabSelectionChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// This also needs only a subscriber; the event carries no index, so handlers must read
        /// ProductSelectedIndex themselves.
        /// </summary>
        public void OnProductSelectionChanged()
        {
            if (ProductSelectionChanged != null)
            {
                ProductSelectionChanged(this, new EventArgs());
            }
        }

        // options tab
        public OrderTicketOptionsTabViewModel OptionsTab 
        {
            get
            {
                return optionsTabViewModel;
            }
        }

        public void OnOptionsBuyButtonClicked()
        {
            if (OptionsBuyButtonClick != null && optionsTabViewModel.IsBuyButtonEnabled)
            {
                OptionsBuyButtonClick(this, new EventArgs());
            }
        }

        public void OnOptionsSellButtonClicked()
        {
            if (OptionsSellButtonClick != null && optionsTabViewModel.IsSellButtonEnabled)
            {
                OptionsSellButtonClick(this, new EventArgs());
            }
        }

        /// <summary>
        /// The store key repeats the property's spelling exactly, so both must stay in step if
        /// either is changed.
        /// </summary>
        public bool IsScrollBarVisbilityAuto
        {
            get
            {
                return (bool)GetValue("IsScrollBarVisbilityAuto");
            }
            set
            {
                SetValue("IsScrollBarVisbilityAuto", value);
            }
        }

        /// <summary>
        /// The constructor never seeds this value, so nothing is stored under it until the view
        /// first sets it. Every set stores the height and then raises ScrollChanged, even when the
        /// height is unchanged, so subscribers read the new value back through this property.
        /// </summary>
        public double ScrollExtentHeight
        {
            get
            {
                return (double)GetValue("ScrollExtentHeight");
            }
            set
            {
                SetValue("ScrollExtentHeight", value);
                if (ScrollChanged != null)
                {
                    ScrollChanged(this, new EventArgs());
                }
            }
        }

        // multi leg tab

        public OrderTicketMultilegOptionsTabViewModel MultilegOptionsTab
        {
            get
            {
                return multilegOptionsTabViewModel;
            }
        }

        /// <summary>
        /// Gated on the multileg tab's buy flag, the same flag the depth buy relay below checks, so
        /// the regular and depth buy actions are allowed under the same condition.
        /// </summary>
        public void OnMultilegBuyButtonClicked()
        {
            if (MultilegBuyButtonClick != null && multilegOptionsTabViewModel.IsBuyButtonEnabled)
            {
                MultilegBuyButtonClick(this, new EventArgs());
            }
        }

        public void OnMultilegSellButtonClicked()
        {
            if (MultilegSellButtonClick != null && multilegOptionsTabViewModel.IsSellButtonEnabled)
            {
                MultilegSellButtonClick(this, new EventArgs());
            }
        }

        public void OnMultilegDepthBuyClicked()
        {
            if (MultilegDepthBuyClick != null && multilegOptionsTabViewModel.IsBuyButtonEnabled)
            {
                MultilegDepthBuyClick(this, new EventArgs());
            }
        }

        public void OnMultilegDepthSellClicked()
        {
            if (MultilegDepthSellClick != null && multilegOptionsTabViewModel.IsSellButtonEnabled)
            {
                MultilegDepthSellClick(this, new EventArgs());
            }
        }

        /// <summary>
        /// Passes when either side is enabled. For example, with buy disabled and sell enabled the
        /// combined depth event still fires; it is dropped only when both flags are off.
        /// </summary>
        public void OnMultilegDepthBuySellClicked()
        {
            if (MultilegDepthBuySellClick != null &&
                (multilegOptionsTabViewModel.IsSellButtonEnabled || multilegOptionsTabViewModel.IsBuyButtonEnabled))
            {
                MultilegDepthBuySellClick(this, new EventArgs());
            }
        }

        /// <summary>
        /// StrategyTypeSelectedIndex below zero means no strategy is selected, so the event is
        /// suppressed until one is chosen. The ticket, dealable-request and price-type relays after
        /// this use the same guard.
        /// </summary>
        public void OnStrategyChanged()
        {
            if (StrategyChanged != null &&
                multilegOptionsTabViewModel.StrategyTypeSelectedIndex >= 0)
            {
                StrategyChanged(this, new EventArgs());
            }
        }

        public void OnOrderTicketChanged()
        {
            if (OrderTicketChanged != null &&
                multilegOptionsTabViewModel.StrategyTypeSelectedIndex >= 0)
            {
                OrderTicketChanged(this, new EventArgs());
            }
        }

        public void OnDealableRequestChanged() 
        {
            if (DealableRequestChanged != null &&
                multilegOptionsTabViewModel.StrategyTypeSelectedIndex >= 0)
            {
                DealableRequestChanged(this, new EventArgs());
            }
        }

        public void OnPriceInTypeChanged()
        {
            if (PriceInTypeChanged != null &&
                multilegOptionsTabViewModel.StrategyTypeSelectedIndex >= 0)
            {
                PriceInTypeChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// Options is 0, Cash is 1 and MultiLeg is 2, and every other name is an alias with one of
        /// those values, so Tabs.OPTIONS_TAB == Tabs.Options is true. ToString on such a value may
        /// give any of its names, so compare by value, not by text.
        /// </summary>
        public enum Tabs
        {
            Options,
            Cash,
            MultiLeg,
            Option = Options, OptionsTab = Options, OPTIONS_TAB = Options,
            CashTab = Cash, MultilegOptionsTab = MultiLeg, PREMIUM_TAB = MultiLeg
        }      

    }
}
