using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace AllaTo.Tools
{
    /// <summary>
    /// Named attribute values (string, int or double) in the order given. The text form has one
    /// "NAME value" a line (or separated by semicolons): strings in double quotes, integers plain,
    /// floats with a decimal point. A prefix up to the last dot of a name is dropped unless the dot
    /// is escaped with a backslash.
    /// </summary>
    public class Attributes : IEnumerable<KeyValuePair<string, object>>
    {
        readonly List<KeyValuePair<string, object>> _items = new List<KeyValuePair<string, object>>();

        public Attributes() { }
        public Attributes(Attributes other) { if (other != null) _items.AddRange(other._items); }

        public int Count => _items.Count;

        /// <summary>Adds a value; a name given twice throws ArgumentException.</summary>
        public void Add(string name, object value)
        {
            if (name != null && ContainsKey(name)) throw new ArgumentException("An attribute named '" + name + "' was already added.");
            _items.Add(new KeyValuePair<string, object>(name, value));
        }

        public bool ContainsKey(string name) => _items.Any(kv => kv.Key == name);
        public bool Remove(string name) => _items.RemoveAll(kv => kv.Key == name) > 0;

        public object this[string name]
        {
            get { var i = _items.FindIndex(kv => kv.Key == name); if (i < 0) throw new KeyNotFoundException(name); return _items[i].Value; }
            set { var i = _items.FindIndex(kv => kv.Key == name); var kv2 = new KeyValuePair<string, object>(name, value); if (i < 0) _items.Add(kv2); else _items[i] = kv2; }
        }

        public IEnumerator<KeyValuePair<string, object>> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        /// <summary>Reads a table of user properties (as the model gives them), names sorted.</summary>
        public static Attributes Parse(Hashtable table)
        {
            var a = new Attributes();
            if (table == null) return a;
            foreach (var key in table.Keys.Cast<object>().Select(k => k.ToString()).OrderBy(k => k, StringComparer.Ordinal))
                a.Add(key, table[key]);
            return a;
        }

        public static Attributes Parse(string text) => Parse(text, false);

        static readonly Regex Entry = new Regex(@"^\s*(?<name>(\\.|[^\s\\])+)\s+(?<value>.*?)\s*$");

        /// <summary>Reads the text form. Lines that can't be read throw with throwException, else are skipped.</summary>
        public static Attributes Parse(string text, bool throwException)
        {
            var a = new Attributes();
            if (string.IsNullOrWhiteSpace(text)) return a;
            foreach (var line in Split(text).Where(l => !string.IsNullOrWhiteSpace(l)))
            {
                try
                {
                    var m = Entry.Match(line);
                    if (!m.Success || m.Groups["value"].Value.Length == 0) throw new FormatException("Can't read the attribute '" + line.Trim() + "'. Write a name, a space and a value.");
                    a.Add(Name(m.Groups["name"].Value), Value(m.Groups["value"].Value));
                }
                catch (Exception) when (!throwException) { }
            }
            return a;
        }

        // Splits at new lines and at semicolons outside quotes.
        static IEnumerable<string> Split(string text)
        {
            var sb = new StringBuilder();
            bool quoted = false;
            foreach (var c in text)
            {
                if (c == '"') quoted = !quoted;
                if (!quoted && (c == ';' || c == '\n' || c == '\r')) { yield return sb.ToString(); sb.Clear(); }
                else sb.Append(c);
            }
            yield return sb.ToString();
        }

        // "beam_attributes.comment" gives "comment"; "a\.b" gives "a.b".
        static string Name(string raw)
        {
            int cut = -1;
            for (int i = 0; i < raw.Length; i++)
            {
                if (raw[i] == '\\') { i++; continue; }
                if (raw[i] == '.') cut = i;
            }
            return Regex.Replace(raw.Substring(cut + 1), @"\\(.)", "$1");
        }

        static object Value(string raw)
        {
            if (raw.Length >= 2 && (raw[0] == '"' || raw[0] == '“') && (raw[raw.Length - 1] == '"' || raw[raw.Length - 1] == '”'))
                return raw.Substring(1, raw.Length - 2);
            if (int.TryParse(raw, NumberStyles.Integer, CultureInfo.InvariantCulture, out int i)) return i;
            if (double.TryParse(raw, NumberStyles.Float, CultureInfo.InvariantCulture, out double d)) return d;
            return raw;
        }

        static string Text(object value)
        {
            switch (value)
            {
                case null: return "\"\"";
                case int i: return i.ToString(CultureInfo.InvariantCulture);
                case double d: var s = d.ToString("R", CultureInfo.InvariantCulture); return s.Contains(".") || s.Contains("E") ? s : s + ".0";
                default: return "\"" + Convert.ToString(value, CultureInfo.InvariantCulture) + "\"";
            }
        }

        public override string ToString() => ToString(false);

        /// <summary>The text form that Parse reads back: one attribute a line, or all on one line separated by semicolons.</summary>
        public string ToString(bool multiLine) =>
            string.Join(multiLine ? Environment.NewLine : "; ", _items.Select(kv => (kv.Key ?? "").Replace(".", "\\.") + " " + Text(kv.Value)));
    }
}
