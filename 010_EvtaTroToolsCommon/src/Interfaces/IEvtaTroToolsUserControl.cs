using System;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.Interfaces
{
    /// <summary>
    /// Every fx user control has to implement this interface.
    /// </summary>
    public interface IEvtaTroToolsUserControl
    {
        /// <summary>
        /// Specifies whether the control had loaded data and is ready to use.
        /// </summary>
        bool IsLoaded { get; }

        /// <summary>
        /// Specifies an event handler used when the control had loaded data.
        /// </summary>
        event EventHandler Loaded;

        /// <summary>
        /// Specifies name for the control.
        /// </summary>
        string MenuCommandText { get; }

        /// <summary>
        /// Specifies the control's configuration file name.
        /// </summary>
        string ConfigurationSectionName { get; }

        /// <summary>
        ///  Sets a service that provides all operations with data.
        /// </summary>
        IEvtaTroTraderService EvtaTroTraderService { set; }

        /// <summary>
        /// Specifies a service that provides localization needs.
        /// </summary>
        ILanguageService LanguageService { get; }

        /// <summary>
        /// Sets a service that provides styles management.
        /// </summary>
        IStyleService StyleService { set; }

        /// <summary>
        /// Specifies a style for control.
        /// </summary>
        IStyle Style { get; }

        /// <summary>
        /// Reloads control.
        /// </summary>
        void Reload();

        /// <summary>
        /// Shows contents of the control.
        /// </summary>
        void ShowContents();

        /// <summary>
        /// Hides contents of the control.
        /// </summary>
        void HideContents();

        /// <summary>
        /// Applies actions before the control is closed.
        /// </summary>
        void OnBeforeClose();
    }
}
