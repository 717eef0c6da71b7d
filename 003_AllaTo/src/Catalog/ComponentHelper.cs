/*
 * Converts between catalog component items and their semicolon-separated text, looking items up in
 * the catalog by name and number. The text parser collects a name, number and type, passes the
 * name and number to the lookup, then sets the type on the item it gets back. The model-component
 * helpers send a component's name and number through the same lookup.
 */
using System;
using System.Linq;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Model;

namespace AllaTo.Catalog
{
    /// <summary>
    /// Component items of the catalog and their text form "name; number; type", any part optional.
    /// </summary>
    public static class ComponentHelper
    {
        /// <summary>The catalog item with that name and/or number; one not in the catalog keeps what was given and no type.</summary>
        public static ComponentItem GetComponentItem(string name, int number)
        {
            var items = new CatalogHandler().GetComponentItems();
            while (items.MoveNext())
            {
                var c = items.Current;
                // int.MinValue means "no number" and an empty name means "no name". When both are
                // missing no item can match, so the loop runs to the end and falls through to the
                // built item.
                if ((string.IsNullOrEmpty(name) || c.Name == name) && (number == int.MinValue || c.Number == number) && !(string.IsNullOrEmpty(name) && number == int.MinValue))
                    return c;
            }
            // A catalog miss still keeps the name and number it was given, and the name doubles as
            // the display name.
            return new ComponentItem { Name = name ?? "", Number = number, UIName = name ?? "" };
        }

        public static ComponentItem GetComponentItem(string text)
        {
            string name = null;
            int number = int.MinValue;
            ComponentItem.ComponentTypeEnum? type = null;
            foreach (var part in (text ?? "").Split(';').Select(p => p.Trim()).Where(p => p.Length > 0))
            {
                // A part that parses as an integer always sets the number, so a name made only of
                // digits is read as a number. Parts of the same kind overwrite earlier ones. A
                // valid type word counts as a type only after a name has been read; otherwise it
                // becomes the name.
                if (int.TryParse(part, out int n)) number = n;
                else if (Enum.TryParse(part, out ComponentItem.ComponentTypeEnum t) && Enum.IsDefined(typeof(ComponentItem.ComponentTypeEnum), t) && name != null) type = t;
                else name = part;
            }
            var item = GetComponentItem(name, number);
            // A type given in the text replaces the type of the item found or built.
            if (type.HasValue) item.Type = type.Value;
            return item;
        }

        public static string GetComponentItemString(ComponentItem item) =>
            item == null ? "" : item.Name + "; " + item.Number + "; " + item.Type;

        public static string GetComponentString(BaseComponent component) =>
            GetComponentItemString(GetComponentItem(component.Name, component.Number));

        public static string GetComponentDescription(BaseComponent component)
        {
            var item = GetComponentItem(component.Name, component.Number);
            // Falls back to the component's own name when the item has no display name, as with a
            // catalog miss for an empty name.
            return string.IsNullOrEmpty(item.UIName) ? component.Name : item.UIName;
        }
    }
}
