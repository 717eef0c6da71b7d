using System;
using System.Diagnostics;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace AllaTo.Tools
{
  /// <summary>
  /// Provides helper methods for xml serialization
  /// </summary>
  public static class DataSerializer
  {
    /// <summary>
    /// Entitize writes newlines inside values as character entities, so they survive the round trip
    /// through XML.
    /// </summary>
    private static readonly XmlWriterSettings XmlWriterSettings;

    static DataSerializer()
    {
      XmlWriterSettings = new XmlWriterSettings
      {
        Indent = true, IndentChars = "  ", NewLineHandling = NewLineHandling.Entitize
      };
    }

    /// <summary>
    /// Attempts to load the xml data at the provided file.
    /// </summary>
    public static bool Load<TItem>(string path, out TItem item)
    {
      // On every failure path, item stays at the default value for TItem and the method returns
      // false.
      item = default;
      try
      {
        if (File.Exists(path))
        {
          using (var fi = File.OpenRead(path))
          using (var xrd = XmlReader.Create(fi))
          {
            var rd = XmlSerializer<TItem>.Instance.Deserialize(xrd);
            // A result of the wrong type, or null, counts as a failure.
            item = rd is TItem ? (TItem) rd : default;
            return rd is TItem;
          }
        }

        return false;
      }
      catch (Exception e)
      {
        item = default;
        Trace.WriteLine(e.InnerException + e.Message + e.StackTrace);
        return false;
      }
    }

    /// <summary>
    /// Attempts to save the specified item to file.
    /// </summary>
    public static bool Save<TItem>(string path, TItem item)
    {
      try
      {
        // File.Create truncates any existing file, so a failed serialization can leave it partly
        // written.
        using (var fi = File.Create(path))
        using (var xwr = XmlWriter.Create(fi, XmlWriterSettings))
        {
          XmlSerializer<TItem>.Instance.Serialize(xwr, item);
          return true;
        }
      }
      catch (Exception e)
      {
        Trace.WriteLine(e.InnerException + e.Message + e.StackTrace);
        return false;
      }
    }

    /// <summary>
    /// Provides a cached instance of XmlSerializer per type.
    /// </summary>
    private static class XmlSerializer<TItem>
    {
      /// <summary>
      /// Building an XmlSerializer is costly, so the generic nested class caches one per TItem.
      /// </summary>
      public static readonly XmlSerializer Instance = new XmlSerializer(typeof(TItem));
    }
  }
}
