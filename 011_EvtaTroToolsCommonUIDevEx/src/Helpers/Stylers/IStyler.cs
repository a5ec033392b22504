using System;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers.Stylers
{
    /// <summary>
    /// Defines a styler that can apply its hosted styles to DevEx GUI components.
    /// </summary>
    internal interface IStyler
    {
        /// <summary>
        /// Sets the common style.
        /// </summary>
        Services.Style.Data.CommonStyle CommonStyle { set; }

        /// <summary>
        /// Sets the DevEx level-specific tools common style.
        /// </summary>
        ToolsCommonStyle ToolsCommonDevExStyle { set; }

        /// <summary>
        /// Sets the tools common style.
        /// </summary>
        Services.Style.Data.ToolsCommonStyle ToolsCommonStyle { set; }

        /// <summary>
        /// Applies its style to the control.
        /// </summary>
        /// <param name="control">The control to be styled.</param>
        void ApplyStyle(object control);

        /// <summary>
        /// Gets the type of controls that the styler applies its style to.
        /// </summary>
        Type ControlType { get; }
    }
}
