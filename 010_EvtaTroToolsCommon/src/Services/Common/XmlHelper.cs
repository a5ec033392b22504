/*
 * Serializes any non-null object to an XML string using XmlSerializer for its runtime type,
 * without an XML declaration; a null argument throws ArgumentNullException.
 */
using System;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace EvtaTro.Tools.Common.Services.Common
{
    class XmlHelper
    {
        public static string GetXmlFor(object o)

        {
            if (o == null) { throw new ArgumentNullException("o"); }
            var sb = new StringBuilder();
            var settings = new XmlWriterSettings { OmitXmlDeclaration = true };
            var writer = XmlWriter.Create(sb, settings);
            var serializer = new XmlSerializer(o.GetType());
            serializer.Serialize(writer, o);
            // The writer buffers output, so it must be flushed before the StringBuilder is read.
            writer.Flush();
            return sb.ToString();
        }
    }
}
