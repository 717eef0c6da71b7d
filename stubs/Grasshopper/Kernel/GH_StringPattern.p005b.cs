// Stand-in for the host SDK: text label patterns and the prudery setting (a copy of the math types' own, until that lands).
using System;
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

}

namespace Grasshopper
{
    public enum GH_PruderyFilter { None, Low, Medium, High, Extreme }

    public static partial class CentralSettings
    {
        static GH_PruderyFilter _prudery = GH_PruderyFilter.Medium;
        public delegate void PruderyLevelChangedEventHandler();
        public static event PruderyLevelChangedEventHandler PruderyLevelChanged;
        public static GH_PruderyFilter PruderyLevel
        {
            get => _prudery;
            set { if (_prudery == value) return; _prudery = value; PruderyLevelChanged?.Invoke(); }
        }
    }
}
