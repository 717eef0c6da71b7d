// Stand-in for the host SDK's colour gradient: grips of colour at parameters, blended linearly between.
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace Grasshopper.GUI.Gradient
{
    public partial class GH_Gradient
    {
        readonly List<KeyValuePair<double, Color>> _grips = new List<KeyValuePair<double, Color>>();

        public void AddGrip(double parameter, Color colour)
        {
            _grips.Add(new KeyValuePair<double, Color>(parameter, colour));
            _grips.Sort((a, b) => a.Key.CompareTo(b.Key));
        }

        /// <summary>The colour at t: the end colours beyond the grips (the first for NaN), a blend between two grips.</summary>
        public Color ColourAt(double t)
        {
            if (_grips.Count == 0) return Color.Black;
            if (!(t > _grips[0].Key)) return _grips[0].Value;
            for (int i = 1; i < _grips.Count; i++)
            {
                if (t > _grips[i].Key) continue;
                var a = _grips[i - 1]; var b = _grips[i];
                double f = (t - a.Key) / (b.Key - a.Key);
                int Mix(int x, int y) => (int)System.Math.Round(x + (y - x) * f);
                return Color.FromArgb(Mix(a.Value.A, b.Value.A), Mix(a.Value.R, b.Value.R), Mix(a.Value.G, b.Value.G), Mix(a.Value.B, b.Value.B));
            }
            return _grips.Last().Value;
        }
    }
}
