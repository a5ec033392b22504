/*
 * Wraps another IStyleService and keeps one created style per type. The first request for a type
 * goes to the wrapped service and its result is stored. Later requests return that same object
 * until ClearCache is called. SaveStyle passes straight through and leaves the cache unchanged,
 * and SetXMLOverride here has an empty body.
 */
using System;
using System.Collections.Generic;

namespace EvtaTro.Tools.Common.Services.Style
{
  public class CachedStyleService : IStyleService
  {
    private readonly Dictionary<Type, object> _cache = new Dictionary<Type, object>();
    private readonly IStyleService _styleService;

    public CachedStyleService(IStyleService styleService)
    {
      // Rejects a null inner service at construction, so the methods below can call it without
      // checks.
      if (styleService == null)
      {
        throw new ArgumentNullException("styleService");
      }

      this._styleService = styleService;
    }

    public void SetXMLOverride(string xml)
    {
    }

    public T CreateStyle<T>() where T : Data.IStyle, new()
    {
      if (CacheContains(typeof(T)))
      {
        return (T)GetCached(typeof(T));
      }

      // Both CreateStyle overloads share one cache, so a style created through either is returned
      // by the other. Every caller gets the same instance, and changes one caller makes are seen
      // by all.
      T style = _styleService.CreateStyle<T>();
      Cache(typeof(T), style);
      return style;
    }

    public object CreateStyle(Type styleType)
    {
      if (CacheContains(styleType))
      {
        return GetCached(styleType);
      }

      object style = _styleService.CreateStyle(styleType);
      Cache(styleType, style);
      return style;
    }

    public void SaveStyle(Data.IStyle style)
    {
      _styleService.SaveStyle(style);
    }

    public void ClearCache()
    {
      _cache.Clear();
    }

    private bool CacheContains(Type styleType)
    {
      return _cache.ContainsKey(styleType);
    }

    private object GetCached(Type styleType)
    {
      return _cache[styleType];
    }

    private void Cache(Type styleType, object styleObject)
    {
      // Dictionary.Add throws on a duplicate key; it is only reached after a lookup has missed.
      _cache.Add(styleType, styleObject);
    }
  }
}
