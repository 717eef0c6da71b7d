/*
 * Wraps a Tekla Position for Grasshopper and lets a position be typed as text of three parts:
 * plane, rotation and depth. Each part is an enum name followed by an offset in brackets. CastFrom
 * splits the text, and the two private helpers read the name and the offset from each part. All
 * six values must resolve, or the cast falls back to the base conversion. ToString writes the same
 * three-part layout.
 */
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model;
using System;
using System.Linq;
using AllaTo.Tools;

namespace AllaTo.Types
{
    public class PositionGoo : GH_Goo<Position>
    {
        public PositionGoo()
        { }

        public PositionGoo(Position pos)
        {  Value = pos;  }

        #region GH_Goo<Position>

        public override IGH_Goo Duplicate()
        { return this; }

        public override bool IsValid
        {  get { return true; }  }

        public override bool CastFrom(object source)
        {
            // get value
            if (source is PositionGoo)
            {
                Value = (source as PositionGoo).Value;
                return true;
            }

            if (source is Position)
            {
                Value = (source as Position);
                return true;
            }

            if (source is Grasshopper.Kernel.Types.GH_String)
                source = (source as Grasshopper.Kernel.Types.GH_String).Value;

            if (source is string)
            {
                // parse the string
                var positions = (source as string).Split(new[] { ',', ';', '\n', '\r' }).Where(e => e.Trim().Length > 0).ToList();

                // Parts are split on commas, semicolons and line breaks, with blank pieces
                // dropped. "MIDDLE(25); FRONT(1.5); BEHIND(0)" gives three parts, while two or
                // four parts skip parsing.
                if (positions.Count == 3)
                {
                    var plane = GetEnumValue<Position.PlaneEnum>(positions[0]);
                    var planeOffset = GetOffset(positions[0]);

                    var rotation = GetEnumValue<Position.RotationEnum>(positions[1]);
                    var rotationOffset = GetOffset(positions[1]);

                    var depth = GetEnumValue<Position.DepthEnum>(positions[2]);
                    var depthOffset = GetOffset(positions[2]);

                    // One unreadable name or offset rejects the whole string; no partial Position
                    // is produced.
                    if (plane.HasValue && planeOffset.HasValue && rotation.HasValue && rotationOffset.HasValue && depth.HasValue && depthOffset.HasValue)
                    {
                        var pos = new Position()
                        {
                            Plane = plane.Value,
                            PlaneOffset = planeOffset.Value,
                            Rotation = rotation.Value,
                            RotationOffset = rotationOffset.Value,
                            Depth = depth.Value,
                            DepthOffset = depthOffset.Value
                        };

                        Value = pos;
                        return true;
                    }
                }
            }           

            return base.CastFrom(source);
        }

        #endregion

        #region IGH_QuickCast Members

        /// <summary>
        /// Takes the text before the first '(', '[' or space, e.g. "FRONT" from "FRONT(1.5)", and
        /// passes it to the enum converter; a null result marks the part as unreadable.
        /// </summary>
        private TEnum? GetEnumValue<TEnum>(string text) where TEnum : struct, IConvertible
        {
            return AllaTo.Tools.EnumHelpers.ObjectToEnumValue<TEnum>(text.Trim().Split(new[] { '(', '[', ' ' })[0].Trim());
        }

        /// <summary>
        /// Captures the text after the first run of '(', '[' or spaces, up to a closing bracket or
        /// space, and parses it with invariant culture: "FRONT(1.5)" gives 1.5, "BEHIND[-20]" gives
        /// -20, and unparsable text gives null.
        /// </summary>
        private double? GetOffset(string text)
        {
            double? result = null;
            var re = System.Text.RegularExpressions.Regex.Match(text.Trim(), @"[\(\[ ]+([^)\] ]*)");
            
            if (re.Groups.Count == 2)
            {
                var s = re.Groups[1].Value;
                double d;
                if (double.TryParse(s, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out d))
                    result = d;
            }
            else
                result = 0.0;

            return result;
        }

        /// <summary>
        /// Plane and depth offsets print with no decimals and rotation with two, e.g. "MIDDLE(25),
        /// FRONT(1.50), BEHIND(0)".
        /// </summary>
        public override string ToString()
        {
            return Value == null ? "No value" : 
                (Value.Plane.ToString() + "(" + Value.PlaneOffset.ToString("F0") + "), " + Value.Rotation.ToString() + "(" + Value.RotationOffset.ToString("F2") + "), " + Value.Depth.ToString() + "(" + Value.DepthOffset.ToString("F0") + ")");
        }

        public override string TypeDescription
        { get { return "Tekla part position"; } }

        public override string TypeName
        { get { return typeof(Position).ToShortString();  } }
        #endregion
    }
}
