/*
 * Loads and saves IStyle objects from an XML workspace file, or from an XML string once
 * SetXMLOverride has been given one. Loading creates a default instance to learn its element name,
 * moves to that element under PTWorkspace/styles, and deserializes it; when the name is empty it
 * reads from the document root. A read failure or a missing element gives a Reset instance
 * instead. Saving replaces the element, or appends it if missing, and writes the file only when no
 * override is set. Each call reloads the source.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.XPath;
using EvtaTro.Tools.Common.Services.Common;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.Services.Style
{
  public class StyleService : IStyleService
  {
    private readonly string m_Path;
    private string m_XMLOverride;

    public StyleService(string path)
    {
      m_Path = path;
      m_XMLOverride = null;
    }

    public object CreateStyle(Type styleType)
    {
      // Activator needs a public parameterless constructor. This instance is used to read
      // XmlElement and is the fallback returned after Reset.
      var style = (IStyle)Activator.CreateInstance(styleType);

      var document = new XmlDocument();

      try
      {
        if (m_XMLOverride == null)
          document.Load(m_Path);
        else
          document.LoadXml(m_XMLOverride);
      }
      catch (Exception ex)
      {
        LoggingService.Instance.Log(ex);
        style.Reset();
        return style;
      }

      var navigator = document.CreateNavigator();

      if (!String.IsNullOrEmpty(style.XmlElement))
      {
        MoveToSectionParent(navigator);
        navigator.MoveToChild(style.XmlElement, "");
      }

      try
      {
        // After a failed move the navigator sits on "styles" or higher, so comparing its local
        // name without regard to case detects a missing section. Example: with no "window" child,
        // a WindowStyle request finds "styles" and returns a Reset instance.
        if (style.XmlElement != "" && !navigator.LocalName.Equals(style.XmlElement, StringComparison.InvariantCultureIgnoreCase))
        {
          style.Reset();
          return style;
        }

        using (var styleReader = navigator.ReadSubtree())
        {
          var serializer = new XmlSerializer(styleType);
          return serializer.Deserialize(styleReader);
        }
      }
      catch (Exception ex)
      {
        LoggingService.Instance.Log(ex);
        style.Reset();
        return style;
      }
    }

    public T CreateStyle<T>() where T : IStyle, new()
    {
      // The cast holds because the non-generic overload returns either an instance of typeof(T) or
      // the deserialized object of that type.
      return (T) CreateStyle(typeof (T));
    }

    public void SetXMLOverride(string xml)
    {
      // Passing null switches loading and saving back to the file at m_Path.
      m_XMLOverride = xml;
    }

    public void SaveStyle(IStyle style)
    {
      var document = new XmlDocument();

      try
      {
        if (m_XMLOverride == null)
          document.Load(m_Path);
        else
          document.LoadXml(m_XMLOverride);
      }
      catch (Exception ex)
      {
        LoggingService.Instance.Log(ex);
        return;
      }

      var navigator = document.CreateNavigator();

      if (!String.IsNullOrEmpty(style.XmlElement))
      {
        MoveToSectionParent(navigator);
        if (!navigator.MoveToChild(style.XmlElement, ""))
        {
          // The failed lookup left the navigator partway down, so a fresh one lets
          // CreateXmlSection walk from the root again.
          navigator = document.CreateNavigator();
          if (!CreateXmlSection(navigator, style))
          {
            LoggingService.Instance.Log( "Could not save " + style.XmlElement + "." );
            return;
          }
        }
      }

      try
      {
        navigator.ReplaceSelf(XmlHelper.GetXmlFor(style));
        // With an override set, the change exists only in this in-memory document, which is
        // discarded when the method returns.
        if (m_XMLOverride == null)
          document.Save(m_Path);
      }
      catch (Exception ex)
      {
        LoggingService.Instance.Log( ex );
      }
    }

    /// <summary>
    /// Each level moves only if that child exists, so a missing level leaves the navigator on the
    /// last node found.
    /// </summary>
    private void MoveToSectionParent(XPathNavigator navigator)
    {
      navigator.MoveToChild("PTWorkspace", "");
      navigator.MoveToChild("styles", "");
    }

    /// <summary>
    /// The serialized style is appended under styles and the navigator moved onto it. SaveStyle
    /// then replaces that new node with the same XML.
    /// </summary>
    private bool CreateXmlSection(XPathNavigator navigator, IStyle style)
    {
      MoveToSectionParent(navigator);

      try
      {
        navigator.AppendChild(XmlHelper.GetXmlFor(style));
        navigator.MoveToChild(style.XmlElement, "");
        return true;
      }
      catch (Exception ex)
      {
        LoggingService.Instance.Log("Could not append " + style.XmlElement + " into " + m_Path + "  file." + ex.ToString() );
        return false;
      }
    }
  }
}
