/*
 * Static helpers that map CLR types to short display labels and map type names back to types, test
 * whether a type derives from an open generic type, and copy a Tekla Position. The methods are
 * independent and share no state. IsAssignableFromGeneric is what lets the menu code match any
 * subclass of TeklaParamBase<> regardless of its type argument.
 */
using System;
using Tekla.Structures.Model;

namespace AllaTo
{
    /// <summary>
    /// Extension methods for regular classes.
    /// </summary>
    internal static class ExtensionMethods
    {
        /// <summary>
        /// Returns the simple type names with spaces burst and primitive typenames shortened.
        /// </summary>
        public static string ToShortString(this Type type)
        {
            string typeName;
            // The checks run in order and the first match wins, so the namespace-restricted Tekla
            // cases only apply when the simple name and namespace both match.
            if (type.Name == "String")
            {
                typeName = "string";
            }
            else if (type.Name == "Int32")
            {
                typeName = "int";
            }
            else if (type.Name == "Double")
            {
                // Double is deliberately labelled "float" here.
                typeName = "float";
            }
            else if (type.Name == "ControlPoint" && type.Namespace == "Tekla.Structures.Model")
            {
                typeName = "Tekla Point";
            }
            else if (type.Name.StartsWith("Control") && type.Namespace == "Tekla.Structures.Model")
            {
                // Every occurrence of "Control" is removed, so a Tekla type named ControlLine
                // becomes "Tekla Line".
                typeName = "Tekla " + type.Name.Replace("Control", "");
            }
            else if (type.Name == "Brep" && type.Namespace == "Tekla.Structures.Model")
            {
                typeName = "Item";
            }
            else if (type.Name == "BaseComponent" && type.Namespace == "Tekla.Structures.Model")
            {
                typeName = "Tekla Component";
            }
            else if (type.Name == "ComponentInput" && type.Namespace == "Tekla.Structures.Model")
            {
                typeName = "Plugin Input";
            }
            else
            {
                // Names from Tekla.Structures.Geometry3d get a "Tekla " prefix; others keep their
                // bare simple name.
                typeName = (type.Namespace.StartsWith("Tekla.Structures.Geometry3d") ? "Tekla " : "") + type.Name;
                // A space is inserted only at a lowercase-to-uppercase boundary. For example,
                // "ModelObject" becomes "Model Object", while a run of capitals such as "BREP" is
                // left together.
                typeName = System.Text.RegularExpressions.Regex.Replace(typeName, "([a-z])([A-Z])", "$1 $2");
            }
            return typeName;
        }

        /// <summary>
        /// Converts string to type. Supports primitive type names.
        /// </summary>
        public static Type GetType(string typeString)
        {
            // Upper-casing makes the aliases case-insensitive, so "text", "Text" and "TEXT" all
            // map to string.
            switch (typeString.ToUpperInvariant())
            {
                case "CHARACTER":
                case "STRING":
                case "TEXT":
                    return typeof(string);
                case "INTEGER":
                case "INT32":
                case "INT":
                    return typeof(int);
                case "FLOAT":
                case "DOUBLE":
                case "NUMBER":
                    return typeof(double);
                default:
                    // Any other name goes to Type.GetType, which returns null when the type cannot
                    // be resolved.
                    return Type.GetType(typeString);
            }
        }

        public static bool IsAssignableFromGeneric(this Type typeToCheck, Type generic)
        {
            // Walks up the base-class chain and stops at object or when BaseType is null.
            while (typeToCheck != null && typeToCheck != typeof(object))
            {
                // Closed generics are compared through their open definition. For example, a base
                // type TeklaParamBase<X> becomes TeklaParamBase<> and then matches the target.
                var currentType = typeToCheck.IsGenericType ? typeToCheck.GetGenericTypeDefinition() : typeToCheck;
                if (generic.IsAssignableFrom(currentType))
                {
                    return true;
                }
                typeToCheck = typeToCheck.BaseType;
            }
            return false;
        }

        public static Position Clone(this Position position)
        {
            // Only these six properties are copied into the new Position.
            return new Position()
            {
                Depth = position.Depth,
                DepthOffset = position.DepthOffset,
                Plane = position.Plane,
                PlaneOffset = position.PlaneOffset,
                Rotation = position.Rotation,
                RotationOffset = position.RotationOffset
            };
        }
    }
}
