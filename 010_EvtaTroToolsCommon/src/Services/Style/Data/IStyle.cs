namespace EvtaTro.Tools.Common.Services.Style.Data
{
    public interface IStyle
    {
        /// <summary>
        /// XML root element for each style. Every implemented style must override
        /// this element if style needs to be serialized.
        /// </summary>
        string XmlElement { get; }

        /// <summary>
        /// Restores the style's default values.
        /// </summary>
        void Reset();
    }
}
