/*
 * Holds the colour settings for the strategy optimizer view as XML-serializable properties under
 * the root element "tools.strategyOptimizer". Reset fills each property with a fixed default
 * colour.
 */
using System.Drawing;
using System.Xml.Serialization;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.StrategyOptimizer.View
{
    [XmlRoot("tools.strategyOptimizer")]
    public class StrategyOptimizerStyle : IStyle
    {
        public XmlColor zeroLineColor { get; set; }
        public XmlColor date1Color { get; set; }
        public XmlColor date3Color { get; set; }
        public XmlColor date5Color { get; set; }
        public XmlColor date7Color { get; set; }
        public XmlColor date9Color { get; set; }
        public XmlColor constantLineColor { get; set; }
        public XmlColor oneSigmaStripColor { get; set; }
        public XmlColor twoSigmaStripColor { get; set; }
        public XmlColor threeSigmaStripColor { get; set; }
        /// <summary>
        /// Returns the same name as the XmlRoot attribute above, so the two strings must be changed
        /// together.
        /// </summary>
        public string XmlElement => "tools.strategyOptimizer";

        /// <summary>
        /// Assigns a default to each of the ten colour properties. The zero line and the constant
        /// line share black.
        /// </summary>
        public void Reset()
        {
            zeroLineColor = XmlColor.FromCLRColor(Color.Black);
            date1Color = XmlColor.FromCLRColor(Color.Red);
            date3Color = XmlColor.FromCLRColor(Color.Blue);
            date5Color = XmlColor.FromCLRColor(Color.Pink);
            date7Color = XmlColor.FromCLRColor(Color.Gray);
            date9Color = XmlColor.FromCLRColor(Color.Green);
            constantLineColor = XmlColor.FromCLRColor(Color.Black);
            oneSigmaStripColor = XmlColor.FromCLRColor(Color.Beige);
            twoSigmaStripColor = XmlColor.FromCLRColor(Color.LightGray);
            threeSigmaStripColor = XmlColor.FromCLRColor(Color.Bisque);
        }
    }
}
