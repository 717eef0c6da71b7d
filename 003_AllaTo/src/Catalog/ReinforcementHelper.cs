using Tekla.Structures.Catalogs;
using System.Globalization;

namespace AllaTo.Catalog
{
    /// <summary>
    /// Provides utility functions for managing reinforement items at Grasshopper.
    /// </summary>
    public static class ReinforcementHelper
    {
        /// <summary>
        /// Makes a text representation of a rebar item.
        /// </summary>
        /// <param name="item">The reinforbar item.</param>
        /// <returns>The text representation.</returns>
        public static string GetRebarItemString(RebarItem item)
        {
            if (item == null)
            {
                return null;
            }
            else if (string.IsNullOrWhiteSpace(item.Size) || string.IsNullOrWhiteSpace(item.Grade))
            {
                // A blank size or grade gives null, the same as a null item.
                return null;
            }
            // The invariant culture keeps '.' as the decimal mark. For example, Size "12", Grade
            // "A" and BendRadius 30.5 give "12; A; 30.5", which GetRebarItem parses back.
            return item.Size + "; " + item.Grade + "; " + item.BendRadius.ToString(CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Gets the rebar item.
        /// </summary>
        /// <param name="input">The string containing the rebar item defintiion.</param>
        /// <returns>The rebar item.</returns>
        public static RebarItem GetRebarItem(string input)
        {
            string[] components = (input ?? string.Empty).Split(';');
            // Needs exactly three fields, so a ';' inside the size or grade makes this return
            // null.
            if (components.Length == 3)
            {
                double bendRadius = 0.0;
                if (!double.TryParse(components[2], NumberStyles.Any, CultureInfo.InvariantCulture, out bendRadius))
                {
                    return null;
                }
                // Trim drops the space that GetRebarItemString puts after each separator.
                return new RebarItem { Size = components[0].Trim(), Grade = components[1].Trim(), BendRadius = bendRadius };
            }
            return null;
        }
    }
}
