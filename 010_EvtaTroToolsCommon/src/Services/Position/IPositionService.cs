using System.Drawing;

namespace EvtaTro.Tools.Common.Services.Position
{
    /// <summary>
    /// Provides positions of the controls.
    /// </summary>
    public interface IPositionService
    {
        /// <summary>
        /// Sizes are stored and looked up per control key.
        /// </summary>
        Size GetControlSize(string controlKey);

        void SaveControlSize(string controlKey, Size size);
    }
}
