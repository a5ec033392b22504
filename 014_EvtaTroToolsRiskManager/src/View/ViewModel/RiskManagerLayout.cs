/*
 * Keeps the visibility and enabled flags that drive the risk manager's form layout, raising
 * PropertyChanged so bound controls follow changes. Flags with a backing field notify on every
 * set, even when the value is unchanged. The auto-properties, such as the legend and combo flags,
 * never notify, so a listener sees changes to them only by reading them again. The constructor
 * shows the pricing tab, the dealer/customer radio group and the customer combo. It starts with
 * the positions and pricing tab contents, risk graph and risk table hidden.
 */
using System.ComponentModel;

namespace EvtaTro.Tools.RiskManager.View.ViewModel {
    public class RiskManagerLayout : INotifyPropertyChanged {
        #region OBSERVABLES
        /// <summary>
        /// Each notification passes one of these strings, and two of them differ from their
        /// property names (PositionsTabHidden, PricingTabHidden), so listeners must compare against
        /// the constants.
        /// </summary>
        public const string ButtonRefreshEnabledProperty = "ButtonRefreshEnabled";
        public const string ButtonGetLivePricesEnabledProperty = "ButtonGetLivePricesEnabled";
        public const string TextBoxHeaderLastEnabledProperty = "TextBoxHeaderLastEnabled";
        public const string ComboTradesVisibleProperty = "ComboTradesVisible";
        public const string PositionsTabHiddenProperty = "PositionsTabHidden";
        public const string RiskTableHiddenProperty = "RiskTableHidden";
        public const string RiskGraphHiddenProperty = "RiskGraphHidden";
        public const string PricingTabHiddenProperty = "PricingTabHidden";
        private bool m_ButtonRefreshEnabled;
        private bool m_ButtonGetLivePricesEnabled;
        private bool m_TextBoxHeaderLastEnabled;
        private bool m_ComboTradesVisible;
        private bool m_PositionsTabContentHidden;
        private bool m_HideRiskTable;
        private bool m_RiskGraphHidden;
        private bool m_PricingTabContentHidden;
        #endregion

        /// <summary>
        /// These sets run before any handler can subscribe, so the notifying ones raise nothing
        /// here.
        /// </summary>
        public RiskManagerLayout() {
            TabPagePricingVisible = true;
            RadioGroupDealerCustomerVisible = true;
            ComboCustomersVisible = true;
            PositionsTabContentHidden = true;
            PricingTabContentHidden = true;
            RiskGraphHidden = true;
            RiskTableHidden = true;
        }

        /// <summary>
        /// Settable only inside the assembly and never announced through PropertyChanged.
        /// </summary>
        public bool LegendLabelActualVisible { get; internal set; }
        public bool LegendLabelCombinedVisible { get; internal set; }
        public bool LegendLabelSimulatedVisible { get; internal set; }
        public bool LegendLinesVisible { get; set; }
        /// <summary>
        /// Unlike the button flags below, this one has a public setter, so code outside the
        /// assembly can toggle it.
        /// </summary>
        public bool ComboTradesVisible {
            get { return m_ComboTradesVisible; }
            set {
                m_ComboTradesVisible = value;
                OnPropertyChanged(ComboTradesVisibleProperty);
            }
        }
        public bool ButtonRefreshEnabled {
            get { return m_ButtonRefreshEnabled; }
            internal set {
                m_ButtonRefreshEnabled = value;
                OnPropertyChanged(ButtonRefreshEnabledProperty);
            }
        }
        public bool ButtonGetLivePricesEnabled {
            get { return m_ButtonGetLivePricesEnabled; }
            internal set {
                m_ButtonGetLivePricesEnabled = value;
                OnPropertyChanged(ButtonGetLivePricesEnabledProperty);
            }
        }
        public bool TextBoxHeaderLastEnabled {
            get { return m_TextBoxHeaderLastEnabled; }
            internal set {
                m_TextBoxHeaderLastEnabled = value;
                OnPropertyChanged(TextBoxHeaderLastEnabledProperty);
            }
        }

        /// <summary>
        /// Plain auto-properties: the constructor sets the first three to true, ComboOfficesVisible
        /// stays false, and none of them notify.
        /// </summary>
        public bool TabPagePricingVisible { get; set; }
        public bool RadioGroupDealerCustomerVisible { get; set; }
        public bool ComboCustomersVisible { get; set; }
        public bool ComboOfficesVisible { get; set; }
        public bool PositionsTabContentHidden {
            get { return m_PositionsTabContentHidden; }
            set {
                m_PositionsTabContentHidden = value;
                OnPropertyChanged(PositionsTabHiddenProperty);
            }
        }
        public bool RiskTableHidden {
            get { return m_HideRiskTable; }
            set {
                m_HideRiskTable = value;
                OnPropertyChanged(RiskTableHiddenProperty);
            }
        }
        public bool RiskGraphHidden {
            get { return m_RiskGraphHidden; }
            set {
                m_RiskGraphHidden = value;
                OnPropertyChanged(RiskGraphHiddenProperty);
            }
        }
        public bool PricingTabContentHidden {
            get { return m_PricingTabContentHidden; }
            set {
                m_PricingTabContentHidden = value;
                OnPropertyChanged(PricingTabHiddenProperty);
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// With no subscribers the setters just store their value and nothing is raised.
        /// </summary>
        protected void OnPropertyChanged(string propertyName) {
            if (PropertyChanged != null) {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
