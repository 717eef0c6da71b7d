/*
 * Converts loosely typed Grasshopper input into enum values, and renders enum members as lookup
 * tables, listings and title-case labels.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Grasshopper.Kernel.Types;

namespace AllaTo.Tools
{
  internal static class EnumHelpers
  {
    /// <summary>
    /// Unwraps Grasshopper goo, then accepts an int, the enum itself, a whole-number string or a
    /// member name; anything else, including a fractional number, gives null. Example: "3" or 3.0
    /// becomes the member numbered 3, and "exact" matches a member named EXACT through the
    /// uppercase check.
    /// </summary>
    public static TEnum? ObjectToEnumValue<TEnum>(Object enumValue) where TEnum : struct, IConvertible
    {
      if (enumValue == null) return null;
      if (enumValue is GH_Goo<string>) enumValue = ((GH_Goo<string>) enumValue).Value;
      else if (enumValue is GH_Goo<int>) enumValue = ((GH_Goo<int>) enumValue).Value;
      else if (enumValue is GH_Goo<double> && ((GH_Goo<double>) enumValue).Value % 1 == 0)
        enumValue = (int) ((GH_Goo<double>) enumValue).Value;
      
      if (enumValue is Int32 || enumValue is TEnum)
        return (TEnum) enumValue;

      double valueParseCheck;
      // A numeric string is cast without checking that the number belongs to a defined member.
      if (Double.TryParse(enumValue as String, out valueParseCheck) && valueParseCheck % 1 == 0)
      {
        return (TEnum)(object)(int)valueParseCheck;
      }

      if (enumValue is String)
      {
        // Check Exact
        var enumValueStr = (String) enumValue;
        if (Enum.IsDefined(typeof(TEnum), enumValueStr))
          return (TEnum) Enum.Parse(typeof(TEnum), enumValueStr);
        // Check Uppercase
        if (Enum.IsDefined(typeof(TEnum), enumValueStr.ToUpperInvariant()))
          return (TEnum) Enum.Parse(typeof(TEnum), enumValueStr.ToUpperInvariant());
        // Check Lowercase
        if (Enum.IsDefined(typeof(TEnum), enumValueStr.ToLowerInvariant()))
          return (TEnum) Enum.Parse(typeof(TEnum), enumValueStr.ToLowerInvariant());
        // Check Title Case
        if (Enum.IsDefined(typeof(TEnum), CultureInfo.InvariantCulture.TextInfo.ToTitleCase(enumValueStr)))
          return (TEnum) Enum.Parse(typeof(TEnum),
            CultureInfo.InvariantCulture.TextInfo.ToTitleCase(enumValueStr));
      }

      return null;
    }

    public static Dictionary<int, string> GetKeyValues<TEnum>() where TEnum : struct, IConvertible
    {
      var dic = new Dictionary<int, string>();
      foreach (int e in Enum.GetValues(typeof(TEnum)))
      {
        dic.Add(e, Enum.GetName(typeof(TEnum), e));
      }

      return dic;
    }

    /// <summary>
    /// Example: for members A = 0 and B = 1 with the default separator, the result is "A = 0", a
    /// newline, then "B = 1".
    /// </summary>
    public static string EnumToString <TEnum>(string separator = "\n") where TEnum : struct, IConvertible
    {
      return Enum.GetValues(typeof(TEnum))
        .Cast<TEnum>()
        .Select(f => f + " = " + Convert.ChangeType(f, f.GetTypeCode()))
        .Aggregate((a, b) => a + separator + b);
    }

    public static string ToTitleCase<TEnum>(TEnum enumValue)
    {
      return ToTitleCase(enumValue.ToString());
    }

    /// <summary>
    /// Lowercasing first matters because TextInfo.ToTitleCase leaves all-caps words unchanged;
    /// "STIRRUP_TYPE_POLYGONAL" becomes "Stirrup Type Polygonal".
    /// </summary>
    public static string ToTitleCase(string str)
    {
      return CultureInfo.CurrentCulture.TextInfo.ToTitleCase(str.Replace("_", " ").ToLower());
    }
  }
}
