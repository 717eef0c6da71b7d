// Stand-in for the host SDK: conversions of plain or wrapped values to integers and text.
using System.Globalization;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel
{
    public enum GH_Conversion { Primary, Secondary, Both }

    public static partial class GH_Convert
    {
        static object Unwrap(object data) => data is IGH_Goo g ? g.ScriptVariable() : data;

        /// <summary>Primary: integers and whole numbers; secondary: text that reads as an integer.</summary>
        public static bool ToInt32(object data, ref int destination, GH_Conversion conversion)
        {
            data = Unwrap(data);
            bool primary = conversion != GH_Conversion.Secondary, secondary = conversion != GH_Conversion.Primary;
            switch (data)
            {
                case int i when primary: destination = i; return true;
                case double d when primary && d == System.Math.Round(d) && System.Math.Abs(d) <= int.MaxValue: destination = (int)d; return true;
                case string s when secondary && int.TryParse(s.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out var r): destination = r; return true;
            }
            return false;
        }

        public static bool ToString_Primary(object data, ref string destination)
        {
            if (!(Unwrap(data) is string s)) return false;
            destination = s;
            return true;
        }
    }
}
