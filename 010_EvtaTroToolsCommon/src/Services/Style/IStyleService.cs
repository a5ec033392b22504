using EvtaTro.Tools.Common.Services.Style.Data;
using System;

namespace EvtaTro.Tools.Common.Services.Style
{
    /// <summary>
    /// Creates, saves and overrides styles. A style created through the generic overload needs a
    /// public parameterless constructor.
    /// </summary>
    public interface IStyleService
    {
        /// <summary>
        /// Creates a style that has the specified type.
        /// </summary>
        /// <typeparam name="T">Type of style to be created.</typeparam>
        /// <returns>Style created.</returns>
        T CreateStyle<T>() where T : IStyle, new();

        /// <summary>
        /// Creates a style that has the specified type.
        /// </summary>
        /// <param name="styleType">Type of the style that is created.</param>
        /// <returns>Style created.</returns>
        object CreateStyle(Type styleType);

        /// <summary>
        /// Saves style.
        /// </summary>
        /// <param name="style">Style to be saved.</param>
        void SaveStyle(IStyle style);

        /// <summary>
        /// Sets XML style.
        /// </summary>
        /// <param name="xml">Style in XML format.</param>
        void SetXMLOverride(string xml);
    }
}
