using System;
using EvtaTro.Tools.Common.Services.Style;

namespace EvtaTro.Tools.Common.Interfaces
{
    /// <summary>
    /// Provides the public interface to LoadingForm for control, ready notification, and logging.
    /// Used by the main Window Form.
    /// </summary>
    public interface ILoadingForm
    {
        /// <summary>
        /// Gets and sets the event handler used when the form opens.
        /// </summary>
        event EventHandler Load;

        /// <summary>
        /// Provides logging of text to the form.
        /// </summary>
        /// <param name="text">Text to be appended to form.</param>
        void AppendText(string text);

        /// <summary>
        /// Provides style to the loading form.
        /// </summary>
        /// <param name="styleService">Style service that is applied to loading form.</param>
        void ApplyStyle(IStyleService styleService);

        /// <summary>
        /// Indicates whether the form displays logs.
        /// </summary>
        bool ListensToLogUpdates { get; }
    }
}
