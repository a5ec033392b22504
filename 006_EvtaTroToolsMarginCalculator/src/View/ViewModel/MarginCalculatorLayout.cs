using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.MarginCalculator.View.ViewModel
{
    /// <summary>
    /// Says which margin calculator inputs are enabled or visible for a trading mode given by two
    /// flags. Every flag starts true, and Create switches some of them off. Apart from
    /// QuantityEnabled, which has a public setter, nothing outside Create changes them. Two
    /// RadioGroupInfo instances hold buy/sell visibility and enablement, one for the common section
    /// and one for the position control.
    /// </summary>
    public class MarginCalculatorLayout
    {
        #region Implementation

        private readonly RadioGroupInfo m_PositionControlRadioGroupInfo = new RadioGroupInfo();
        private bool m_QuantityEnabled = true;
        private bool m_TypeEnabled = true;
        private bool m_TypeVisible = true;
        private bool m_LabelsVisible = true;
        private bool m_LastEnabled = true;
        private bool m_LastVisible = true;
        private bool m_PositionControlOtherControlsEnabled = true;
        private bool m_PositionControlVisible = true;
        private readonly RadioGroupInfo m_CommonRadioGroupInfo = new RadioGroupInfo();

        public bool QuantityEnabled
        {
            get
            {
                return m_QuantityEnabled;
            }
            set
            {
                m_QuantityEnabled = value;
            }
        }

        public bool TypeEnabled
        {
            get
            {
                return m_TypeEnabled;
            }
        }

        public bool TypeVisible
        {
            get
            {
                return m_TypeVisible;
            }
        }

        public bool LastEnabled
        {
            get
            {
                return m_LastEnabled;
            }
        }

        public bool LastVisible
        {
            get
            {
                return m_LastVisible;
            }
        }

        public bool LabelsVisible
        {
            get
            {
                return m_LabelsVisible;
            }
        }

        public bool PositionControlOtherControlsEnabled
        {
            get
            {
                return m_PositionControlOtherControlsEnabled;
            }
        }

        public bool PositionControlVisible
        {
            get
            {
                return m_PositionControlVisible;
            }
        }

        public RadioGroupInfo PositionControlRadioGroup
        {
            get
            {
                return m_PositionControlRadioGroupInfo;
            }
        }

        public RadioGroupInfo CommonRadioGroup
        {
            get
            {
                return m_CommonRadioGroupInfo;
            }
        }

        /// <summary>
        /// Example: unitTrade true and isBTTCashTrader false disables quantity and both common
        /// buy/sell options, leaving them visible. It also hides and disables position-control
        /// sell. With isBTTCashTrader true, the common buy/sell, type, last and labels are all
        /// hidden or disabled, and so is the whole position control, while quantity still follows
        /// unitTrade.
        /// </summary>
        public static MarginCalculatorLayout Create(bool unitTrade, bool isBTTCashTrader)
        {
            var layout = new MarginCalculatorLayout();
            //Quantity
            layout.m_QuantityEnabled = !unitTrade;

            //CommonBuySell
            layout.m_CommonRadioGroupInfo.BuyEnabled = !unitTrade;
            layout.m_CommonRadioGroupInfo.SellEnabled = !unitTrade;

            //Common
            if(isBTTCashTrader)
            {
                // Runs after the unitTrade assignments, so when isBTTCashTrader is true the common
                // buy/sell end up disabled and hidden whatever unitTrade is.
                layout.m_CommonRadioGroupInfo.BuyEnabled = false;
                layout.m_CommonRadioGroupInfo.BuyVisible = false;
                layout.m_CommonRadioGroupInfo.SellEnabled = false;
                layout.m_CommonRadioGroupInfo.SellVisible = false;
                
                layout.m_TypeVisible = false;
                layout.m_TypeEnabled = false;

                layout.m_LastEnabled = false;
                layout.m_LastVisible = false;

                layout.m_LabelsVisible = false;
            }

            //PositionControl
            if(isBTTCashTrader)
            {
                layout.m_PositionControlRadioGroupInfo.BuyEnabled = false;
                layout.m_PositionControlRadioGroupInfo.BuyVisible = false;
                layout.m_PositionControlRadioGroupInfo.SellEnabled = false;
                layout.m_PositionControlRadioGroupInfo.SellVisible = false;
                
                layout.m_PositionControlOtherControlsEnabled = false;
                layout.m_PositionControlVisible = false;
            }
            else
            {
                // Only sell depends on unitTrade here. Buy keeps its default true, so a unit trade
                // leaves a buy-only group whose Enabled is still true.
                layout.m_PositionControlRadioGroupInfo.SellEnabled = !unitTrade;
                layout.m_PositionControlRadioGroupInfo.SellVisible = !unitTrade;
            }

            return layout;
        }
        #endregion

        /// <summary>
        /// Buy/sell state for one radio group. All four flags default to true.
        /// </summary>
        public class RadioGroupInfo
        {
            public RadioGroupInfo()
            {
                BuyVisible = true;
                BuyEnabled = true;
                SellEnabled = true;
                SellVisible = true;
            }
            public bool BuyVisible { get; set; }
            public bool SellVisible { get; set; }
            public bool BuyEnabled { get; set; }
            public bool SellEnabled { get; set; }
            /// <summary>
            /// Neither the constructor nor Create sets this, so it stays 0 unless a caller assigns
            /// it.
            /// </summary>
            public int RadioCount { get; set; }

            /// <summary>
            /// Looks only at the enabled flags, not visibility. For example, the common group in a
            /// unit trade has both disabled, so this is false.
            /// </summary>
            public bool Enabled
            {
                get
                {
                    return BuyEnabled || SellEnabled;
                }
            }
        }
    }
}
