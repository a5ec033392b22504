/*
 * Holds the state behind one settings panel: a working Settings copy that the inputs edit, an
 * original copy to compare against, the focused input and the number format. The panel type fixes
 * the input mode at construction. The current panel is edited through data binding, and the
 * modified one through spin editors with limits from a SpinHelper. Edits arrive through
 * OnInputValueChanged, which writes the working copy without raising its PropertyChanged and then
 * raises SettingsInputChanged with a bold flag. ChangeOriginalSettings replaces the baseline and
 * re-raises every visible input so listeners recompute that flag.
 */
using System.ComponentModel;
using System;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;

namespace EvtaTro.Tools.Common.UI.Controls.Settings
{
    public class SettingsViewModel : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Raised after each input edit or refresh, and only computed when someone subscribes. It
        /// carries the bold flag computed against m_OriginalSettings.
        /// </summary>
        public event EventHandler<SettingsInputChangedEventArgs> SettingsInputChanged;

        public const string FocusedInputProperty = "FocusedInput";
        public const string DoubleFormatProperty = "DoubleFormat";

        private readonly SettingsInputMode m_SettingsInputMode;
        private readonly SettingsUserControlType m_SettingsUserControlType;
        private readonly ILanguageService m_LanguageService;
        private readonly SpinHelper m_SpinHelper;
        private readonly bool m_StrikeIncrementVisible;
        private SettingsInput m_FocusedInput;
        private DoubleFormat m_DoubleFormat;
        /// <summary>
        /// Set and cleared only by BeginUpdateFromParentModel and EndUpdateFromParentModel, and
        /// read in this class only by IsUpdatingFromParentModel, so callers decide what it
        /// suppresses.
        /// </summary>
        private bool m_UpdatingFromParentModel;

        /// <summary>
        /// m_Settings is what the inputs edit, and m_OriginalSettings is the baseline for the bold
        /// flag. Both are readonly and never replaced, so anything bound to Settings keeps pointing
        /// at the same object.
        /// </summary>
        private readonly Data.Settings m_Settings = new Data.Settings();
        private readonly Data.Settings m_OriginalSettings = new Data.Settings();

        public SettingsViewModel(SettingsUserControlType settingsUserControlType, ILanguageService languageService)
            : this(settingsUserControlType, languageService, true)
        {
        }

        /// <summary>
        /// Rejects Undefined. CurrentSettings gets DataBinding mode and no SpinHelper, so
        /// SpinHelper is null there. Every other type gets SpinEdit mode and its own SpinHelper.
        /// </summary>
        public SettingsViewModel(SettingsUserControlType settingsUserControlType, ILanguageService languageService, bool strikeIncrementVisible)
        {
            if (settingsUserControlType == SettingsUserControlType.Undefined)
            {
                throw new ApplicationException("Can not create view model for Undefined user control type.");
            }

            m_SettingsUserControlType = settingsUserControlType;
            m_SettingsInputMode = settingsUserControlType == SettingsUserControlType.CurrentSettings ? SettingsInputMode.DataBinding : SettingsInputMode.SpinEdit;
            if (m_SettingsInputMode == SettingsInputMode.SpinEdit)
            {
                m_SpinHelper = new SpinHelper();
            }
            m_LanguageService = languageService;
            m_StrikeIncrementVisible = strikeIncrementVisible;
        }

        public SettingsInputMode SettingsInputMode
        {
            get { return m_SettingsInputMode; }
        }

        public SettingsUserControlType SettingsUserControlType
        {
            get { return m_SettingsUserControlType; }
        }

        public Data.Settings Settings
        {
            get { return m_Settings; }
            // Copies the given values into both the original and the working settings, so right
            // after assignment no input differs from its original. The passed object itself is not
            // kept. Each copied property raises PropertyChanged on m_Settings.
            set
            {
                value.CopyTo(m_OriginalSettings);
                value.CopyTo(m_Settings);
            }
        }

        /// <summary>
        /// The literal keys here equal Strings.GroupCurrentSetting and
        /// Strings.GroupModifiedSettings, but they are not read from those constants.
        /// </summary>
        public string Caption
        {
            get
            {
                switch (m_SettingsUserControlType)
                {
                    case SettingsUserControlType.CurrentSettings:
                        return m_LanguageService.GetString("tools.model.group.currentsettings");
                    case SettingsUserControlType.ModifiedSettings:
                        return m_LanguageService.GetString("tools.model.group.modifiedsettings");
                    default:
                        return string.Empty;
                }
            }
        }

        public ILanguageService LanguageService
        {
            get { return m_LanguageService; }
        }

        public SpinHelper SpinHelper
        {
            get { return m_SpinHelper; }
        }

        public SettingsInput FocusedInput
        {
            get { return m_FocusedInput; }
            // Raises PropertyChanged even when the same input is set again. SettingsMediator
            // listens for this on the current panel.
            set
            {
                m_FocusedInput = value;
                OnPropertyChanged(FocusedInputProperty);
            }
        }

        public DoubleFormat DoubleFormat
        {
            get { return m_DoubleFormat; }
            set
            {
                m_DoubleFormat = value;
                OnPropertyChanged(DoubleFormatProperty);
            }
        }

        public bool IsUpdatingFromParentModel
        {
            get { return m_UpdatingFromParentModel; }
        }

        public bool StrikeIncrementVisible
        {
            get { return m_StrikeIncrementVisible; }
        }

        public void OnInputGotFocus(SettingsInput input)
        {
            FocusedInput = input;
        }

        /// <summary>
        /// Example: with the original Crux at 1.25, entering 1.30 makes the working Crux 1.30 and
        /// the event carries fontBold true, unless DoubleHelper.AreValuesEqual treats the two as
        /// equal under m_DoubleFormat. Entering 1.25 again gives false.
        /// </summary>
        public void OnInputValueChanged(SettingsInput input, double value)
        {
            // BeginUpdate/EndUpdate make this write raise no PropertyChanged on m_Settings.
            // EndUpdate does not raise the skipped event afterwards either.
            m_Settings.BeginUpdate();
            m_Settings[input] = value;
            m_Settings.EndUpdate();

            // Bubble up
            if (SettingsInputChanged == null)
            {
                return;
            }
            // The event carries the value passed in, while the comparison reads the stored value
            // back through the indexer.
            bool fontBold = !DoubleHelper.AreValuesEqual(m_Settings[input], m_OriginalSettings[input], m_DoubleFormat);
            SettingsInputChanged(this, new SettingsInputChangedEventArgs(input, value, fontBold));
        }

        /// <summary>
        /// The flag is a plain bool, not a counter, so one End call clears it after any number of
        /// Begin calls.
        /// </summary>
        public void BeginUpdateFromParentModel()
        {
            m_UpdatingFromParentModel = true;
        }

        public void EndUpdateFromParentModel()
        {
            m_UpdatingFromParentModel = false;
        }

        /// <summary>
        /// Only the baseline changes and working values stay as they are. RefreshInputs then raises
        /// SettingsInputChanged for each visible input so its bold flag matches the new baseline.
        /// </summary>
        public void ChangeOriginalSettings(Data.Settings settings)
        {
            settings.CopyTo(m_OriginalSettings);
            RefreshInputs();
        }

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Re-raises the value of every visible input so that listeners compare
        /// it again against the original settings.
        /// </summary>
        private void RefreshInputs()
        {
            // Walks every value of the SettingsInput enum.
            foreach (SettingsInput item in Enum.GetValues(typeof(SettingsInput)))
            {
                // NotSpecified has no field behind it.
                if (item == SettingsInput.NotSpecified)
                {
                    continue;
                }
                // When StrikeIncrement is hidden it gets no event, so its bold state is not
                // recalculated here.
                if (!m_StrikeIncrementVisible && item == SettingsInput.StrikeIncrement)
                {
                    continue;
                }

                // Writes the current value back unchanged and raises the event with a fresh
                // comparison against the new baseline.
                OnInputValueChanged(item, m_Settings[item]);
            }
        }
    }
}
