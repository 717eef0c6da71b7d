/*
 * Reads and writes Tekla Structures attribute values through static helpers. Three readers fetch
 * one named value from report properties, user-defined attributes or component attributes, pick
 * the typed getter from AttributeTypeEnum, and return the boxed value, or null when the getter
 * reports failure. The date type is read as an integer number of seconds and turned into a
 * DateTime counted from DATETIME_EPOCH. SetUDAs writes a collection of name/value pairs onto a
 * model object, project info or phase, optionally writing reset values to same-named attributes
 * before the new values go in.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.Model;
using AllaTo.Forms;

namespace AllaTo.Tools
{
    public class AttributesIO
    {
        public enum AttributeTypeEnum
        {
            auto, @string, @int, @float, date
        }
        /// <summary>
        /// Date values are this instant plus the stored integer in seconds, so 86400 reads back as
        /// 2 January 1970 at midnight.
        /// </summary>
        public static readonly DateTime DATETIME_EPOCH = new DateTime(1970, 1, 1);
        public AttributesIO() { }
        /// <summary>
        /// Reads a report property by name; whichever case runs, a getter returning false leaves
        /// the result null.
        /// </summary>
        public static object GetReportPropertyValue(ModelObject obj, string name, AttributeTypeEnum type)
        {
            object value = null;
            switch (type)
            {
                // Auto probes double, then int, then string, and keeps the first getter that
                // returns true; if all three fail the result is null.
                case AttributeTypeEnum.auto:
                    double value_double = 0;
                    if (obj.GetReportProperty(name, ref value_double)) { value = value_double; }
                    else
                    {
                        int value_int = 0;
                        if (obj.GetReportProperty(name, ref value_int)) { value = value_int; }
                        else
                        {
                            string value_str = null;
                            if (obj.GetReportProperty(name, ref value_str)) { value = value_str; }
                        }
                    }
                    break;
                case AttributeTypeEnum.@float:
                    double value_double2 = 0;
                    if (obj.GetReportProperty(name, ref value_double2)) { value = value_double2; }
                    break;
                case AttributeTypeEnum.@int:
                    int value_int2 = 0;
                    if (obj.GetReportProperty(name, ref value_int2)) { value = value_int2; }
                    break;
                case AttributeTypeEnum.date:
                    int value_int3 = 0;
                    if (obj.GetReportProperty(name, ref value_int3)) { value = DATETIME_EPOCH.AddSeconds(value_int3); }
                    break;
                default:
                    string value_str2 = null;
                    if (obj.GetReportProperty(name, ref value_str2)) { value = value_str2; }
                    break;
            }
            return value;
        }

        /// <summary>
        /// Reads a user-defined attribute by name, using the typed getters except in auto mode.
        /// </summary>
        public static object GetUDAValue(ModelObject obj, string name, AttributeTypeEnum type)
        {
            object value = null;
            switch (type)
            {
                case AttributeTypeEnum.auto:
                    // Auto fetches every user property into a Hashtable and keeps the entry whose
                    // key equals name exactly, so the value keeps whatever boxed type the table
                    // holds; no match leaves null.
                    Hashtable table = new Hashtable();
                    obj.GetAllUserProperties(ref table);
                    foreach(DictionaryEntry row in table)
                    {
                        if((string)row.Key == name)
                        {
                            value = row.Value;
                        }
                    }
                    break;
                case AttributeTypeEnum.@float:
                    double value_double = 0;
                    if (obj.GetUserProperty(name, ref value_double)) { value = value_double; }
                    break;
                case AttributeTypeEnum.@int:
                    int value_int = 0;
                    if (obj.GetUserProperty(name, ref value_int)) { value = value_int; }
                    break;
                case AttributeTypeEnum.date:
                    int value_int2 = 0;
                    if (obj.GetUserProperty(name, ref value_int2)) { value = DATETIME_EPOCH.AddSeconds(value_int2); }
                    break;
                default:
                    string value_str = null;
                    if (obj.GetUserProperty(name, ref value_str)) { value = value_str; }
                    break;
            }
            return value;
        }

        /// <summary>
        /// Same dispatch as GetReportPropertyValue, but reads through the component's GetAttribute
        /// overloads.
        /// </summary>
        public static object GetComponentAttributeValue(BaseComponent obj, string name, AttributeTypeEnum type)
        {
            object value = null;
            switch (type)
            {
                case AttributeTypeEnum.auto:
                    double value_double = 0;
                    if (obj.GetAttribute(name, ref value_double)) { value = value_double; }
                    else
                    {
                        int value_int = 0;
                        if (obj.GetAttribute(name, ref value_int)) { value = value_int; }
                        else
                        {
                            string value_str = null;
                            if (obj.GetAttribute(name, ref value_str)) { value = value_str; }
                        }
                    }
                    break;
                case AttributeTypeEnum.@float:
                    double value_double2 = 0;
                    if (obj.GetAttribute(name, ref value_double2)) { value = value_double2; }
                    break;
                case AttributeTypeEnum.@int:
                    int value_int2 = 0;
                    if (obj.GetAttribute(name, ref value_int2)) { value = value_int2; }
                    break;
                case AttributeTypeEnum.date:
                    int value_int3 = 0;
                    if (obj.GetAttribute(name, ref value_int3)) { value = DATETIME_EPOCH.AddSeconds(value_int3); }
                    break;
                default:
                    string value_str2 = null;
                    if (obj.GetAttribute(name, ref value_str2)) { value = value_str2; }
                    break;
            }
            return value;
        }

        /// <summary>
        /// Writes each string, double or int value in UDAs to the object; objects that are not a
        /// ModelObject, ProjectInfo or Phase are left untouched.
        /// </summary>
        public static void SetUDAs(object teklaObj, Attributes UDAs, bool resetUDAsWithSameName = true)
        {
            // A null or empty collection returns before any attribute is read or written.
            if (UDAs == null || !UDAs.Any()) { return; }
            if (teklaObj is ModelObject)
            {
                var obj = teklaObj as ModelObject;
                if (resetUDAsWithSameName)
                {
                    // For a model object, only names that already exist are considered for reset,
                    // found by reading all current user properties.
                    Hashtable existingUDAs = new Hashtable();
                    obj.GetAllUserProperties(ref existingUDAs);
                    var sameNameStrList= new List<string>();
                    var sameNameDoubleList = new List<string>();
                    var sameNameIntList = new List<string>();
                    foreach (KeyValuePair<string,object> row in UDAs)
                    {
                        if (existingUDAs.ContainsKey(row.Key))
                        {
                            Type type = existingUDAs[row.Key].GetType();
                            // A reset happens only when the stored type differs from the new
                            // value's type; for example, an existing string "WEIGHT" receiving
                            // 12.5 is written as an empty string before the double is set, while a
                            // same-typed value is simply overwritten by the second write.
                            if(type != row.Value.GetType())
                            {
                                // The name goes to the list for its existing type, so the reset
                                // value is written under the old type; existing types other than
                                // these three are not reset.
                                if (type == typeof(string))
                                {
                                    sameNameStrList.Add(row.Key);
                                }
                                else if (type == typeof(Double))
                                {
                                    sameNameDoubleList.Add(row.Key);
                                }
                                else if (type == typeof(Int32))
                                {
                                    sameNameIntList.Add(row.Key);
                                }
                            }
                        }
                    }
                    // Each collected name gets one reset value of its own type, so every value
                    // list matches its name list in length.
                    var emptyStrList = sameNameStrList.Select(u => { return string.Empty; }).ToList();
                    var zeroDoubleList = sameNameDoubleList.Select(u => { return -2147483648.0; }).ToList();
                    var zeroIntList = sameNameIntList.Select(u => { return Int32.MinValue; }).ToList();
                    // This reset write must come before the write of the new values.
                    obj.SetUserProperties(sameNameStrList, emptyStrList, sameNameDoubleList, zeroDoubleList, sameNameIntList, zeroIntList);
                }

                // Values are grouped by runtime type, and only the string, Double and Int32 groups
                // are written; a value of any other type, such as a DateTime, is not written, and
                // a missing group yields empty lists.
                var group = UDAs.GroupBy(u => u.Value.GetType());
                var nameList = group.FirstOrDefault(g => g.Key == typeof(string))?.Select(u => u.Key).ToList() ?? new List<string>();
                var strValueList = group.FirstOrDefault(g => g.Key == typeof(string))?.Select(u => (string)u.Value).ToList() ?? new List<string>();
                var propertyNameList = group.FirstOrDefault(g => g.Key == typeof(Double))?.Select(u => u.Key).ToList() ?? new List<string>();
                var doubleValueList = group.FirstOrDefault(g => g.Key == typeof(Double))?.Select(u => (Double)u.Value).ToList() ?? new List<double>();
                var intPropertyNameList = group.FirstOrDefault(g => g.Key == typeof(Int32))?.Select(u => u.Key).ToList() ?? new List<string>();
                var intValueList = group.FirstOrDefault(g => g.Key == typeof(Int32))?.Select(u => (Int32)u.Value).ToList() ?? new List<int>();
                obj.SetUserProperties(nameList, strValueList, propertyNameList, doubleValueList, intPropertyNameList, intValueList);
            }
            else if(teklaObj is ProjectInfo)
            {
                var proj = teklaObj as ProjectInfo;
                // Project info is written one attribute at a time, not through list-based calls.
                foreach (KeyValuePair<string, object> _pair in UDAs)
                {
                    // Unlike the model-object branch, the reset here writes all three types for
                    // every key, whatever type is stored now, and then the real value is written.
                    if (resetUDAsWithSameName)
                    {
                        proj.SetUserProperty(_pair.Key, Int32.MinValue);
                        proj.SetUserProperty(_pair.Key, -2147483648.0);
                        proj.SetUserProperty(_pair.Key, String.Empty);
                    }
                    // A value that is neither double, Int32 nor string is not written, although
                    // the reset above has still run when requested.
                    if(_pair.Value is double x)
                    {
                        proj.SetUserProperty(_pair.Key, x);
                    }
                    else if (_pair.Value is Int32 y)
                    {
                        proj.SetUserProperty(_pair.Key, y);
                    }
                    else if (_pair.Value is string z)
                    {
                        proj.SetUserProperty(_pair.Key, z);
                    }
                }
            }
            else if (teklaObj is Phase)
            {
                // Phases follow the same per-key reset-then-write sequence as project info.
                var ph = teklaObj as Phase;
                foreach (KeyValuePair<string, object> _pair in UDAs)
                {
                    if (resetUDAsWithSameName)
                    {
                        ph.SetUserProperty(_pair.Key, Int32.MinValue);
                        ph.SetUserProperty(_pair.Key, -2147483648.0);
                        ph.SetUserProperty(_pair.Key, String.Empty);
                    }
                    if (_pair.Value is double x)
                    {
                        ph.SetUserProperty(_pair.Key, x);
                    }
                    else if (_pair.Value is Int32 y)
                    {
                        ph.SetUserProperty(_pair.Key, y);
                    }
                    else if (_pair.Value is string z)
                    {
                        ph.SetUserProperty(_pair.Key, z);
                    }
                }
            }
        }
    }
}
