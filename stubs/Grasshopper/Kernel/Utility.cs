// Stand-in for the host SDK: small utilities for text patterns, text distance, integer wrapping,
// pure dates and times, and relative tree addressing.
using System;
using System.Collections;
using System.Globalization;
using System.Text.RegularExpressions;
using Grasshopper.Kernel.Data;

namespace Grasshopper.Kernel
{
    /// <summary>Counts through labels made of a pool of characters: A, B, ..., Z, AA, AB, ... up to a depth.</summary>
    public partial class GH_StringPattern
    {
        readonly string _pool;
        readonly int _depth;
        long _n;
        public GH_StringPattern(string pool) : this(pool, int.MaxValue) { }
        public GH_StringPattern(string pool, int depth) { _pool = pool; _depth = Math.Max(1, depth); }
        public string FormatMask { get; set; } = "{0}";
        public void Reset() => _n = 0;
        public string Next()
        {
            var n = _n++;
            var label = "";
            for (int len = 0; ; n = n / _pool.Length - 1)
            {
                label = _pool[(int)(n % _pool.Length)] + label;
                if (n < _pool.Length || ++len >= _depth) break;
            }
            return string.Format(FormatMask ?? "{0}", label);
        }
    }

    public static partial class GH_MathUtil
    {
        /// <summary>Wraps an index into 0..count-1 (negative indices count from the end).</summary>
        public static int WrapInteger(int value, int count)
        {
            if (count <= 0) return 0;
            var r = value % count;
            return r < 0 ? r + count : r;
        }
    }

    public enum GH_TimeKind { Neither, Time, Date, DateAndTime }

    public static partial class GH_Convert
    {
        public static bool StringToDate(string text, ref DateTime date)
        {
            if (text == null) return false;
            if (DateTime.TryParse(text.Trim(), CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, out var d)
                || DateTime.TryParse(text.Trim(), CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, out d)) { date = d; return true; }
            return false;
        }
    }
}

namespace Grasshopper.Kernel.Data
{
    /// <summary>A relative address in a tree: "{a;b}[i]" adds a, b to the last path elements and i to the item index.</summary>
    public partial class GH_PathOffset
    {
        int[] _path = new int[0];
        int _item;
        public bool PathWrap { get; set; }
        public bool ItemWrap { get; set; }

        /// <summary>Reads "{±a;±b}", "[±i]" or both, e.g. "{+1}[-1]"; null when the text is no offset.</summary>
        public static GH_PathOffset ParseString(string text)
        {
            var m = Regex.Match(text ?? "", @"^\s*(?:\{([^}]*)\})?\s*(?:\[\s*([+-]?\d+)\s*\])?\s*$");
            if (!m.Success || (!m.Groups[1].Success && !m.Groups[2].Success)) return null;
            var o = new GH_PathOffset();
            if (m.Groups[1].Success)
            {
                var parts = m.Groups[1].Value.Split(';');
                o._path = new int[parts.Length];
                for (int i = 0; i < parts.Length; i++)
                    if (!int.TryParse(parts[i].Trim(), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out o._path[i])) return null;
            }
            if (m.Groups[2].Success) o._item = int.Parse(m.Groups[2].Value, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture);
            return o;
        }

        /// <summary>Finds the target of (path, index) in a tree. Out-of-range targets wrap when asked, else fail.</summary>
        public bool OffsetPath(GH_Path path, int index, IGH_Structure tree, ref GH_Path targetPath, ref int targetIndex)
        {
            targetPath = null;
            if (_path.Length > path.Length) return false;
            var ix = path.Indices;
            for (int i = 0; i < _path.Length; i++) ix[path.Length - _path.Length + i] += _path[i];
            var p = new GH_Path(ix);
            if (!tree.Paths.Contains(p))
            {
                if (!PathWrap || tree.PathCount == 0) return false;
                // Wrap by position in the tree's path list.
                var k = tree.Paths.IndexOf(path);
                if (k < 0 || _path.Length == 0) return false;
                p = tree.Paths[GH_MathUtil.WrapInteger(k + _path[_path.Length - 1], tree.PathCount)];
            }
            IList branch = tree.get_Branch(p);
            var j = index + _item;
            if (j < 0 || j >= branch.Count)
            {
                if (!ItemWrap || branch.Count == 0) return false;
                j = GH_MathUtil.WrapInteger(j, branch.Count);
            }
            targetPath = p;
            targetIndex = j;
            return true;
        }
    }
}
