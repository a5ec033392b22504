/*
 * Turns the view model's DoubleFormat and Volatility into format strings that a view can bind to.
 * It raises its own PropertyChanged events so bound views can refresh. The constructor subscribes
 * to the view model first and then computes both groups once, so every string is set before any
 * change arrives. A DoubleFormat change refreshes the general and custom strings. A Volatility
 * change refreshes the volatility, delta and gamma strings. Each string is assigned through its
 * property setter, which raises PropertyChanged with the matching constant.
 */
using System.ComponentModel;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.OptionCalculator.View.ViewModel;

namespace EvtaTro.Tools.OptionCalculator.View
{
    public class DoubleFormatHelper : INotifyPropertyChanged
    {
        /// <summary>
        /// Each constant equals the name of the property whose setter passes it to
        /// OnPropertyChanged, so listeners can compare names with these constants.
        /// </summary>
        public const string FormatStringProperty = "FormatString";
        public const string CustomFormatStringProperty = "CustomFormatString";
        public const string VolatilityFormatStringProperty = "VolatilityFormatString";
        public const string DeltaFormatStringProperty = "DeltaFormatString";
        public const string GammaFormatStringProperty = "GammaFormatString";

        /// <summary>
        /// The view model that supplies the values. The constructor subscribes to its
        /// PropertyChanged, and nothing in this class removes that subscription.
        /// </summary>
        private readonly OptionCalculatorViewModel m_ViewModel;
        private string m_FormatString;
        private string m_CustomFormatString;
        private string m_VolatilityFormatString;
        private string m_DeltaFormatString;
        private string m_GammaFormatString;

        public DoubleFormatHelper(OptionCalculatorViewModel viewModel)
        {
            m_ViewModel = viewModel;
            m_ViewModel.PropertyChanged += m_ViewModel_PropertyChanged;

            // Both methods read the view model directly rather than each other's results, so the
            // order of these two initial calls does not matter.
            OnDoubleFormatViewModelPropertyChanged();
            OnVolatilityViewModelPropertyChanged();
        }

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Reads through to the view model on every access, so it is always current even though
        /// this class raises no change event for it.
        /// </summary>
        public DoubleFormat Format => m_ViewModel.DoubleFormat;

        public string FormatString
        {
            get => m_FormatString;
            set
            {
                m_FormatString = value;
                OnPropertyChanged(FormatStringProperty);
            }
        }

        public string CustomFormatString
        {
            get => m_CustomFormatString;
            set
            {
                m_CustomFormatString = value;
                OnPropertyChanged(CustomFormatStringProperty);
            }
        }

        public string VolatilityFormatString
        {
            get => m_VolatilityFormatString;
            set
            {
                m_VolatilityFormatString = value;
                OnPropertyChanged(VolatilityFormatStringProperty);
            }
        }

        public string DeltaFormatString
        {
            get => m_DeltaFormatString;
            set
            {
                m_DeltaFormatString = value;
                OnPropertyChanged(DeltaFormatStringProperty);
            }
        }

        public string GammaFormatString
        {
            get => m_GammaFormatString;
            set
            {
                m_GammaFormatString = value;
                OnPropertyChanged(GammaFormatStringProperty);
            }
        }

        private void OnPropertyChanged(string property)
        {
            // Raising is skipped when no handler is attached, which avoids a
            // NullReferenceException from invoking a null delegate.
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(property));
            }
        }

        /// <summary>
        /// Filters by property name and ignores every other view model change. One event can match
        /// at most one of the two checks.
        /// </summary>
        private void m_ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == OptionCalculatorViewModel.DoubleFormatProperty)
            {
                OnDoubleFormatViewModelPropertyChanged();
            }

            if (e.PropertyName == OptionCalculatorViewModel.VolatilityProperty)
            {
                OnVolatilityViewModelPropertyChanged();
            }
        }

        /// <summary>
        /// Both strings come from the view model's current format through FormatHelper, so they
        /// always change together.
        /// </summary>
        private void OnDoubleFormatViewModelPropertyChanged()
        {
            FormatString = FormatHelper.GetFormatString(m_ViewModel.DoubleFormat);
            CustomFormatString = FormatHelper.GetCustomFormatString(m_ViewModel.DoubleFormat);
        }

        /// <summary>
        /// For volatility at or below zero, the volatility column uses the symbol's own format, and
        /// delta and gamma use Pip. This covers the 0.0 the view model sets when no calculation
        /// result is available. For positive volatility, such as 0.12, volatility is shown as a
        /// percentage and delta and gamma with four decimals.
        /// </summary>
        private void OnVolatilityViewModelPropertyChanged()
        {
            if (m_ViewModel.Volatility <= 0.0)
            {
                VolatilityFormatString = FormatHelper.GetFormatString(m_ViewModel.DoubleFormat);
                
                GammaFormatString = FormatHelper.GetFormatString(DoubleFormat.Pip);
                DeltaFormatString = FormatHelper.GetFormatString(DoubleFormat.Pip);
            }
            else
            {
                VolatilityFormatString = FormatHelper.GetFormatString(DoubleFormat.Percentage);
                GammaFormatString = FormatHelper.GetFormatString(DoubleFormat.FourDecimals);
                DeltaFormatString = FormatHelper.GetFormatString(DoubleFormat.FourDecimals);
            }
        }
    }
}
