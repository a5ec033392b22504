/*
 * XML-serializable style settings for the volatility pricing model view: four colours, the
 * selected tab and two top-row integers. Reset fills every property with a default value.
 */
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.VolatilityPricingModel.View.Data;
using System.Drawing;
using System.Xml.Serialization;

namespace EvtaTro.Tools.VolatilityPricingModel.View
{
    [XmlRoot(ElementName = "tools.volatilityPricingModel")]
    public class VolatilityPricingModelStyle : IStyle
    {
        /// <summary>
        /// Must stay equal to the XmlRoot ElementName above; the two are separate literals.
        /// </summary>
        public const string XmlElementName = "tools.volatilityPricingModel";

        #region Properties

        /// <summary>
        /// No XmlElement attributes are present, so XmlSerializer uses these lower-case property
        /// names as the element names.
        /// </summary>
        public XmlColor currentColor
        {
            get;
            set;
        }

        public XmlColor modifiedColor
        {
            get;
            set;
        }

        public XmlColor defaultColor
        {
            get;
            set;
        }

        public VolatilityPricingModelTab selectedTab
        {
            get;
            set;
        }

        public int topRowPremium
        {
            get;
            set;
        }

        public int topRowChange
        {
            get;
            set;
        }

        public XmlColor markedRowsColor
        {
            get;
            set;
        }

        #endregion

        #region IStyle

        public string XmlElement
        {
            get { return XmlElementName; }
        }

        public void Reset()
        {
            // The defaults are red for current, blue for modified and marked rows, and black for
            // default; the tab defaults to Skew, topRowPremium to 36 and topRowChange to 33.
            currentColor = XmlColor.FromCLRColor(Color.Red);
            modifiedColor = XmlColor.FromCLRColor(Color.Blue);
            defaultColor = XmlColor.FromCLRColor(Color.Black);
            selectedTab = VolatilityPricingModelTab.Skew;
            topRowPremium = 36;
            topRowChange = 33;
            markedRowsColor = XmlColor.FromCLRColor(Color.Blue);
        }

        #endregion
    }
}
