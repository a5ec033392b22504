/*
 * Reads and writes a control's saved Size in an XML configuration file at a fixed path, reloading
 * the file on every call. Each control has a section named by its key under
 * PTConfiguration/accountWorkspaces/Accounts, and that section holds a namespaced Size child.
 * Failures while loading or reading are logged and give Size.Empty, or an aborted save. Saving
 * creates a missing section with an empty Size, replaces the Size node, then writes the whole file
 * back.
 */
using System;
using System.Drawing;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.XPath;
using EvtaTro.Tools.Common.Services.Common;
using EvtaTro.Tools.Common.Services.Logging;

namespace EvtaTro.Tools.Common.Services.Position
{
  public class PositionService : IPositionService
  {
    private readonly string m_Path;

    public PositionService(string path)
    {
      m_Path = path;
    }

    public Size GetControlSize(string controlKey)
    {
      var document = new XmlDocument();

      try
      {
        document.Load(m_Path);
      }
      catch (Exception ex)
      {
        LoggingService.Instance.Log(ex);
        return Size.Empty;
      }

      var navigator = document.CreateNavigator();
      // The result is ignored. If the section or Size element is missing, the navigator stays on
      // an ancestor; the serializer then meets the wrong element and throws, and the catch below
      // returns Size.Empty.
      MoveToControlSection(navigator, controlKey);
      navigator.MoveToChild("Size", "http://www.protrader2.com");

      try
      {
        using (var sizeReader = navigator.ReadSubtree())
        {
          var serializer = new XmlSerializer(typeof(Size), "http://www.protrader2.com");
          return (Size)serializer.Deserialize(sizeReader);
        }
      }
      catch (Exception ex)
      {
        LoggingService.Instance.Log(ex);
        return Size.Empty;
      }
    }

    public void SaveControlSize(string controlKey, Size size)
    {
      var document = new XmlDocument();

      try
      {
        document.Load(m_Path);
      }
      catch (Exception ex)
      {
        LoggingService.Instance.Log(ex);
        return;
      }

      var navigator = document.CreateNavigator();
      if (!MoveToControlSection(navigator, controlKey))
      {
        // A failed lookup leaves the navigator partway down the path, so a fresh one is taken for
        // CreateControlSection to walk again from the document root.
        navigator = document.CreateNavigator();
        if (!CreateControlSection(navigator, controlKey))
        {
          LoggingService.Instance.Log("Could not save " + controlKey + " size.");
          return;
        }
      }

      navigator.MoveToChild("Size", "http://www.protrader2.com");

      try
      {
        // ReplaceSelf swaps the Size node for the serialized size. The file is saved only if that
        // replacement succeeded.
        navigator.ReplaceSelf(XmlHelper.GetXmlFor(size));
        document.Save(m_Path);
      }
      catch (Exception ex)
      {
        LoggingService.Instance.Log(ex);
      }
    }

    /// <summary>
    /// On success the navigator is moved into the new section, so the caller continues from it just
    /// as after a successful MoveToControlSection.
    /// </summary>
    private bool CreateControlSection(XPathNavigator navigator, string xmlSection)
    {
      MoveToControlSectionParent(navigator);

      try
      {
        navigator.AppendChild(BuildXmlSection(xmlSection));
        navigator.MoveToChild(xmlSection, "http://www.protrader2.com");
        return true;
      }
      catch (Exception ex)
      {
        LoggingService.Instance.Log("Could not append " + xmlSection + " into " + m_Path + "  file." + ex.ToString());
        return false;
      }
    }

    private bool MoveToControlSection(XPathNavigator navigator, string xmlSection)
    {
      MoveToControlSectionParent(navigator);
      return navigator.MoveToChild(xmlSection, "http://www.protrader2.com");
    }

    /// <summary>
    /// Each MoveToChild moves only if the child exists, so a missing level leaves the navigator on
    /// the last node found. The first two levels use the empty namespace and Accounts uses the
    /// namespaced one.
    /// </summary>
    private void MoveToControlSectionParent(XPathNavigator navigator)
    {
      navigator.MoveToChild("PTConfiguration", "");
      navigator.MoveToChild("accountWorkspaces", "");
      navigator.MoveToChild("Accounts", "http://www.protrader2.com");
    }

    /// <summary>
    /// Produces the section element, named by the key, around the XML for an empty Size, with no
    /// XML declaration. WriteRaw inserts that XML unescaped, and Flush is needed before the builder
    /// holds the output.
    /// </summary>
    private string BuildXmlSection(string xmlSection)
    {
      var stringBuilder = new System.Text.StringBuilder();
      var settings = new XmlWriterSettings();
      settings.OmitXmlDeclaration = true;
      var xmlWriter = XmlWriter.Create(stringBuilder, settings);
      xmlWriter.WriteStartElement(xmlSection);
      xmlWriter.WriteRaw(XmlHelper.GetXmlFor(Size.Empty));
      xmlWriter.WriteEndElement();
      xmlWriter.Flush();
      return stringBuilder.ToString();
    }
  }
}
