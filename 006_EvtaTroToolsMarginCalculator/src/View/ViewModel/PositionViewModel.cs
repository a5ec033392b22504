/*
 * Holds the inputs for one position in the margin calculator: buy/sell, quantity, tenor, strike,
 * type and last price. Setters are internal, so only this assembly changes the values. Most
 * setters raise PropertyChanged using the name constants below. SelectedStrike, Types and
 * CalculateMargin raise nothing. MarginCalculatorOrderPlacer reads these values when it builds
 * orders, and it skips any position whose Quantity is 0.
 */
using System.ComponentModel;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.MarginCalculator.View.ViewModel
{
    public class PositionViewModel : INotifyPropertyChanged
    {
        public const string SelectedTenorProperty = "SelectedTenor";
        public const string SelectedTypeProperty = "SelectedType";
        /// <summary>
        /// Has the same value as BuySellProperty, so a listener comparing against either constant
        /// matches the same event.
        /// </summary>
        public const string SelectedBuySell = "BuySell";
        public const string BuySellProperty = "BuySell";
        public const string QuantityProperty = "Quantity";
        /// <summary>
        /// The StrikeProperties setter raises "Strikes", not the property's own name, so listeners
        /// must compare against this constant.
        /// </summary>
        public const string StrikesProperty = "Strikes";
        public const string TenorsProperty = "Tenors";
        public const string LastProperty = "Last";
        public const string TenorEditModeProperty = "TenorEditMode";

        #region Implementation
        private StrikeRangeProperties m_Strikes;
        private double m_Last;
        private BuySell m_BuySell;
        private int m_Quantity;
        private TenorData m_SelectedTenor;
        private TypeData m_SelectedType;
        private TenorData[] m_Tenors;
        private LookUpDateEditMode m_TenorEditMode;

        /// <summary>
        /// Starts as a buy with margin calculation on; Quantity stays 0, so no order is built until
        /// it is set.
        /// </summary>
        public PositionViewModel()
        {
            CalculateMargin = true;
            m_BuySell = BuySell.Buy;
        }

        #region INotifyPropertyChanged implementation
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        public BuySell BuySell
        {
            get { return m_BuySell; }
            internal set
            {
                m_BuySell = value;
                OnPropertyChanged(BuySellProperty);
            }
        }
        public int Quantity
        {
            get
            {
                return m_Quantity;
            }
            internal set
            {
                m_Quantity = value;
                OnPropertyChanged(QuantityProperty);
            }
        }
        public TenorData SelectedTenor
        {
            get
            {
                return m_SelectedTenor;
            }
            internal set
            {
                m_SelectedTenor = value;
                OnPropertyChanged(SelectedTenorProperty);
            }
        }
        public LookUpDateEditMode TenorEditMode
        {
            get
            {
                return m_TenorEditMode;
            }
            internal set
            {
                m_TenorEditMode = value;
                OnPropertyChanged(TenorEditModeProperty);
            }
        }
        /// <summary>
        /// Auto-property without notification. A null value here makes order building throw.
        /// </summary>
        public double? SelectedStrike { get; internal set; }

        internal bool CalculateMargin { get; set; }
        public TenorData[] Tenors
        {
            get
            {
                return m_Tenors;
            }
            internal set
            {
                m_Tenors = value;
                OnPropertyChanged(TenorsProperty);
            }
        }

        public StrikeRangeProperties StrikeProperties
        {
            get
            {
                return m_Strikes;
            }
            internal set
            {
                m_Strikes = value;
                OnPropertyChanged(StrikesProperty);
            }
        }

        /// <summary>
        /// Auto-property, so replacing the array raises no PropertyChanged.
        /// </summary>
        public TypeData[] Types { get; internal set; }
        public TypeData SelectedType
        {
            get
            {
                return m_SelectedType;
            }
            internal set
            {
                m_SelectedType = value;
                OnPropertyChanged(SelectedTypeProperty);
            }
        }
        public double Last
        {
            get
            {
                return m_Last;
            }
            internal set
            {
                // Like the other notifying setters, this raises the event even when the value is
                // unchanged.
                m_Last = value;
                OnPropertyChanged(LastProperty);
            }
        }
        #endregion

        private void OnPropertyChanged(string property)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(property));
            }
        }
    }
}
