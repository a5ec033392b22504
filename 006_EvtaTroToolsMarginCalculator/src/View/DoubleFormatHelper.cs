/*
 * Keeps a format string in step with the view model's DoubleFormat and tells its own listeners
 * when that string changes. The constructor subscribes to the view model and builds the first
 * string through FormatHelper.GetFormatString. After that, a DoubleFormat change in the view model
 * goes to m_ViewModel_PropertyChanged, which sets FormatString, which raises PropertyChanged for
 * "FormatString". Format reads straight through to the view model, so no event is raised for it
 * here.
 */
using System.ComponentModel;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using EvtaTro.Tools.MarginCalculator.View.ViewModel;

namespace EvtaTro.Tools.MarginCalculator.View
{
    public class DoubleFormatHelper : INotifyPropertyChanged
    {
        public const string FormatStringProperty = "FormatString";

        private readonly MarginCalculatorViewModel m_ViewModel;
        private string m_FormatString;

        public event PropertyChangedEventHandler PropertyChanged;

        public DoubleFormatHelper(MarginCalculatorViewModel viewModel)
        {
            m_ViewModel = viewModel;
            m_ViewModel.PropertyChanged += m_ViewModel_PropertyChanged;

            // Written to the field rather than the property, so construction raises no
            // PropertyChanged.
            m_FormatString = FormatHelper.GetFormatString(m_ViewModel.DoubleFormat);
        }

        public DoubleFormat Format
        {
            get
            {
                return m_ViewModel.DoubleFormat;
            }
        }

        public string FormatString
        {
            get
            {
                return m_FormatString;
            }
            set
            {
                // The event is raised on every set, even when the new string equals the old one.
                m_FormatString = value;
                OnPropertyChanged(FormatStringProperty);
            }
        }

        private void OnPropertyChanged(string property)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(property));
            }
        }

        private void m_ViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only a DoubleFormat change rebuilds the string; notifications for any other view
            // model property are ignored.
            if(e.PropertyName == MarginCalculatorViewModel.DoubleFormatProperty)
            {
                OnDoubleFormatViewModelPropertyChanged();
            }
        }

        private void OnDoubleFormatViewModelPropertyChanged()
        {
            FormatString = FormatHelper.GetFormatString(m_ViewModel.DoubleFormat);
        }
    }
}
