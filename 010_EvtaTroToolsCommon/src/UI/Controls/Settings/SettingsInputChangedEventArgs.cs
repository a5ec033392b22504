/*
 * Carries one settings change raised by SettingsViewModel.SettingsInputChanged: which input
 * changed, the value passed in, and whether that input now differs from the original settings.
 */
using System;

namespace EvtaTro.Tools.Common.UI.Controls.Settings
{
    public class SettingsInputChangedEventArgs : EventArgs
    {
        private readonly SettingsInput m_Input;
        private readonly bool m_FontBold;
        private readonly double m_Value;

        public SettingsInputChangedEventArgs(SettingsInput input, double value, bool fontBold)
        {
            m_Input = input;
            m_Value = value;
            m_FontBold = fontBold;
        }

        public double Value
        {
            get { return m_Value; }
        }

        public SettingsInput Input
        {
            get { return m_Input; }
        }

        /// <summary>
        /// True when the working value no longer equals the original under the view model's
        /// DoubleFormat. It is false right after both copies are set to the same values.
        /// </summary>
        public bool FontBold
        {
            get { return m_FontBold; }
        }
    }
}
