namespace EvtaTro.Tools.Common.UI.Controls.Settings
{
    /// <summary>
    /// Provides the public interface for indicators used for displaying settings  on the tools.
    /// </summary>
    public interface ISettingsUserControl
    {
        /// <summary>
        /// Provides the data for certain settings user control.
        /// </summary>
        SettingsViewModel ViewModel { get; }
    }
}
