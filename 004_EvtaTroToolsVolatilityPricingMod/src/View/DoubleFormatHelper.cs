/*
 * Derives two format strings from the view model's DoubleFormat and exposes them as bindable
 * properties. The constructor subscribes to the view model's PropertyChanged event and then
 * computes both strings once. After that, each "DoubleFormat" change recomputes them through
 * FormatHelper, and listeners are notified for FormatString first and then for CustomFormatString.
 */
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.VolatilityPricingModel.View.ViewModel;
using System.ComponentModel;

namespace EvtaTro.Tools.VolatilityPricingModel.View
{
    public class DoubleFormatHelper : INotifyPropertyChanged
    {
        public const string FormatStringProperty = "FormatString";
        public const string CustomFormatStringProperty = "CustomFormatString";

        private VolatilityPricingModelViewModel m_ViewModel;
        private string m_FormatString;
        private string m_CustomFormatString;

        public DoubleFormat Format
        {
            // Reads straight through to the view model, so this class raises no notification for
            // Format itself; only the two string properties notify.
            get { return m_ViewModel.DoubleFormat; }
        }

        public string FormatString
        {
            get { return m_FormatString; }
            set
            {
                m_FormatString = value;
                OnPropertyChanged(FormatStringProperty);
            }
        }

        public string CustomFormatString
        {
            get { return m_CustomFormatString; }
            set
            {
                m_CustomFormatString = value;
                OnPropertyChanged(CustomFormatStringProperty);
            }
        }

        public DoubleFormatHelper(VolatilityPricingModelViewModel viewModel)
        {
            m_ViewModel = viewModel;
            // The subscription keeps both strings in step with later DoubleFormat changes made on
            // the view model.
            m_ViewModel.PropertyChanged += m_ViewModel_PropertyChanged;

            // Sets the strings before any binding reads them; nothing is subscribed yet, so
            // OnPropertyChanged finds PropertyChanged null and raises nothing.
            OnDoubleFormatViewModelPropertyChanged();
        }

        private void OnDoubleFormatViewModelPropertyChanged()
        {
            FormatString = FormatHelper.GetFormatString(m_ViewModel.DoubleFormat);
            CustomFormatString = FormatHelper.GetCustomFormatString(m_ViewModel.DoubleFormat);
        }

        private void OnPropertyChanged(string property)
        {
            // Skips raising the event when there are no listeners, which is the case during
            // construction.
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(property));
            }
        }

        #region Event Handlers

        public event PropertyChangedEventHandler PropertyChanged;

        private void m_ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Compares against the literal property name; every other view model change is
            // ignored.
            if (e.PropertyName == "DoubleFormat")
            {
                OnDoubleFormatViewModelPropertyChanged();
            }
        }

        #endregion
    }
}
