/*
 * Holds the five chart series colors of the option calculator as an XML-serializable style under
 * the element "tools.optionCalculator". Reset fills in default colors. GetSeriesColors converts
 * the stored colors, in order 1 to 5, into System.Drawing colors for the chart.
 */
using System.Drawing;
using System.Xml.Serialization;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.OptionCalculator.View
{
    [XmlRoot(ElementName = OptionCalculatorStyle.XmlElementName)]
    public class OptionCalculatorStyle : IStyle
    {
        public const string XmlElementName = "tools.optionCalculator";

        public XmlColor series1Color { get; set; }
        public XmlColor series2Color { get; set; }
        public XmlColor series3Color { get; set; }
        public XmlColor series4Color { get; set; }
        public XmlColor series5Color { get; set; }

        /// <summary>
        /// Calls ToCLRColor on all five properties, so Reset or deserialization must have set each
        /// of them before this is called. The array index matches the series number minus one.
        /// </summary>
        public Color[] GetSeriesColors()
        {
            return new[]
            {
                series1Color.ToCLRColor(),
                series2Color.ToCLRColor(),
                series3Color.ToCLRColor(),
                series4Color.ToCLRColor(),
                series5Color.ToCLRColor()
            };
        }

        #region IStyle Members

        public string XmlElement => XmlElementName;

        public void Reset()
        {
            series1Color = XmlColor.FromCLRColor(Color.Red);
            series2Color = XmlColor.FromCLRColor(Color.Blue);
            // The three-argument FromArgb sets alpha to 255. The values (255, 0, 255) give magenta
            // and (64, 64, 64) give dark grey.
            series3Color = XmlColor.FromCLRColor(Color.FromArgb(255, 0, 255));
            series4Color = XmlColor.FromCLRColor(Color.FromArgb(64, 64, 64));
            series5Color = XmlColor.FromCLRColor(Color.Green);
        }

        #endregion
    }
}
