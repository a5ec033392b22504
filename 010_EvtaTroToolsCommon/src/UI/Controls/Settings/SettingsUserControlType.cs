namespace EvtaTro.Tools.Common.UI.Controls.Settings
{
    /// <summary>
    /// Represents type of the settings usercontrol.
    /// </summary>
    public enum SettingsUserControlType
    {
        /// <summary>
        /// Undefined indicator type.
        /// </summary>
        Undefined,
        /// <summary>
        /// Settings usercontrol for current settings.
        /// </summary>
        CurrentSettings,
        /// <summary>
        /// Settings usercontrol for modified settings.
        /// </summary>
        ModifiedSettings,
        Current = CurrentSettings, Modified = ModifiedSettings
    }
}
