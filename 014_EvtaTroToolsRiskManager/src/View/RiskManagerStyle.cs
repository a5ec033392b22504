/*
 * Holds the risk manager's chart and table colors as an XML-serializable style, with a root
 * element name, the XmlElement property and Reset for restoring defaults. Reset assigns all nine
 * color properties, so a freshly constructed instance has null colors until it is called.
 */
using System.Xml.Serialization;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.RiskManager.View {
	[XmlRootAttribute("tools.riskManager")]
	public class RiskManagerStyle : IStyle {
		public XmlColor constantLineColor { get; set; }
		public XmlColor oneSigmaStripColor { get; set; }
		public XmlColor twoSigmaStripColor { get; set; }
		public XmlColor threeSigmaStripColor { get; set; }

		public XmlColor colorActual { get; set; }
		public XmlColor colorSimulated { get; set; }
		public XmlColor colorCombined { get; set; }

		public XmlColor currentColor { get; set; }
		public XmlColor modifiedColor { get; set; }

		/// <summary>
		/// Returns the same name as the XmlRootAttribute above; keep the two equal when renaming.
		/// </summary>
		public string XmlElement { get { return "tools.riskManager"; } }

		public void Reset() {
			colorSimulated = XmlColor.FromCLRColor(System.Drawing.Color.Black);
			colorActual = XmlColor.FromCLRColor(System.Drawing.Color.Blue);
			colorCombined = XmlColor.FromCLRColor(System.Drawing.Color.Red);

			currentColor = XmlColor.FromCLRColor(System.Drawing.Color.Blue);
			modifiedColor = XmlColor.FromCLRColor(System.Drawing.Color.Red);

			constantLineColor = XmlColor.FromCLRColor(System.Drawing.Color.Black);
			oneSigmaStripColor = XmlColor.FromCLRColor(System.Drawing.Color.Beige);
			twoSigmaStripColor = XmlColor.FromCLRColor(System.Drawing.Color.LightGray);
			threeSigmaStripColor = XmlColor.FromCLRColor(System.Drawing.Color.Bisque);
		}
	}
}
