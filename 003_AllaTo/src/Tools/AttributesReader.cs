/*
 * Reads a named value from a Tekla model object's report properties, from its user-defined
 * attributes, or from a component's attributes, and returns it boxed, or null when the lookup
 * fails. The requested type picks which typed getter is called. For auto, the code tries double,
 * then int, then string, and keeps the first that succeeds. User-defined attributes are the
 * exception: there, auto scans all user properties by name.
 */
using System.Collections;
using System.Collections.Specialized;
using Grasshopper.Kernel.Data;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
  public class AttributesReader : OrderedDictionary
  {
    /// <summary>
    /// Any value not handled by a named case in a switch, including string, falls to the default
    /// branch and reads a string.
    /// </summary>
    public enum AttributeTypeEnum
    {
      auto,
      @string,
      @int,
      @float
    }

    public static object GetReportPropertyValue(ModelObject obj, string name, AttributeTypeEnum type)
    {
      object value = null;
      switch (type)
      {
        // The probe order matters: whenever the double lookup succeeds, a numeric value comes back
        // as a double, even if an int lookup would also have worked.
        case AttributeTypeEnum.auto:
          double vDouble = 0;
          if (obj.GetReportProperty(name, ref vDouble)) value = vDouble;
          else
          {
            int vInt = 0;
            if (obj.GetReportProperty(name, ref vInt)) value = vInt;
            else
            {
              string vString = null;
              if (obj.GetReportProperty(name, ref vString)) value = vString;
            }
          }

          break;

        case AttributeTypeEnum.@int:
          int vInt2 = 0;
          if (obj.GetReportProperty(name, ref vInt2)) value = vInt2;

          break;

        case AttributeTypeEnum.@float:
          double vDouble2 = 0;
          if (obj.GetReportProperty(name, ref vDouble2)) value = vDouble2;

          break;

        default:
          string vString2 = null;
          if (obj.GetReportProperty(name, ref vString2)) value = vString2;
          break;
      }

      return value;
    }

    public static object GetUDAValue(ModelObject obj, string name, AttributeTypeEnum type)
    {
      object value = null;
      switch (type)
      {
        // Auto does not probe types here; it takes the stored value as GetAllUserProperties
        // returns it, with its own type, and yields null when no key equals name exactly.
        case AttributeTypeEnum.auto:
          Hashtable vht = new Hashtable();
          obj.GetAllUserProperties(ref vht);
          foreach (DictionaryEntry item in vht)
          {
            if ((string)item.Key == name) value = item.Value;
          }

          break;

        case AttributeTypeEnum.@int:
          int vInt = 0;
          if (obj.GetUserProperty(name, ref vInt)) value = vInt;
          break;

        case AttributeTypeEnum.@float:
          double vDouble = 0;
          if (obj.GetUserProperty(name, ref vDouble)) value = vDouble;
          break;

        default:
          string vString = null;
          if (obj.GetUserProperty(name, ref vString)) value = vString;
          break;
      }

      return value;
    }

    /// <summary>
    /// Uses the same lookup scheme as GetReportPropertyValue, applied to component attributes
    /// through GetAttribute.
    /// </summary>
    public static object GetComponentAttributeValue(BaseComponent obj, string name, AttributeTypeEnum type)
    {
      object value = null;
      switch (type)
      {
        case AttributeTypeEnum.auto:
          double vDouble = 0;
          if (obj.GetAttribute(name, ref vDouble)) value = vDouble;
          else
          {
            int vInt = 0;
            if (obj.GetAttribute(name, ref vInt)) value = vInt;
            else
            {
              string vString = null;
              if (obj.GetAttribute(name, ref vString)) value = vString;
            }
          }

          break;

        case AttributeTypeEnum.@int:
          int vInt2 = 0;
          if (obj.GetAttribute(name, ref vInt2)) value = vInt2;

          break;

        case AttributeTypeEnum.@float:
          double vDouble2 = 0;
          if (obj.GetAttribute(name, ref vDouble2)) value = vDouble2;

          break;

        default:
          string vString2 = null;
          if (obj.GetAttribute(name, ref vString2)) value = vString2;
          break;
      }

      return value;
    }
  }
}
