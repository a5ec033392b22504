/*
 * Links the two settings panels so that moving focus in the current-settings panel puts the same
 * input in focus in the modified-settings panel. Each control registers once, and its type is read
 * from its view model. At most one control of each type is kept. Only the current panel's
 * PropertyChanged is subscribed, and the handler forwards FocusedInput to the modified panel
 * through OnInputGotFocus.
 */
using System;
using System.ComponentModel;

namespace EvtaTro.Tools.Common.UI.Controls.Settings
{
    public class SettingsMediator
    {
        private ISettingsUserControl m_Current;
        private ISettingsUserControl m_Modified;

        /// <summary>
        /// Throws ArgumentException for Undefined and ApplicationException when a type is
        /// registered a second time.
        /// </summary>
        public void Register(ISettingsUserControl userControl)
        {
            var type = userControl.ViewModel.SettingsUserControlType;
            if (type == SettingsUserControlType.Undefined)
            {
                throw new ArgumentException("Settings type can not be Undefined.", "type");
            }
            
            if (type == SettingsUserControlType.CurrentSettings)
            {
                if (m_Current != null)
                {
                    throw new ApplicationException("Current settings already registered");
                }
                m_Current = userControl;
                m_Current.ViewModel.PropertyChanged += m_CurrentViewModel_PropertyChanged;
            }
            if (type == SettingsUserControlType.ModifiedSettings)
            {
                if (m_Modified != null)
                {
                    throw new ApplicationException("Modified settings already registered");
                }
                m_Modified = userControl;
            }
        }

        private void m_CurrentViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Other property changes, such as DoubleFormat, are ignored.
            if (e.PropertyName == SettingsViewModel.FocusedInputProperty)
            {
                SettingsInput input = m_Current.ViewModel.FocusedInput;
                m_Modified.ViewModel.OnInputGotFocus(input);
            }
        }
    }
}
