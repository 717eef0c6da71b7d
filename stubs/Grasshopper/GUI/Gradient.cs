// Stand-in for the host SDK's colour gradient: grips of parameter and colour, blended linearly.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using GH_IO.Serialization;

namespace Grasshopper.GUI.Gradient
{
    public partial class GH_Gradient
    {
        readonly List<KeyValuePair<double, Color>> _grips = new List<KeyValuePair<double, Color>>();

        public int GripCount => _grips.Count;
        public void AddGrip(double t, Color colour)
        {
            _grips.Add(new KeyValuePair<double, Color>(t, colour));
            _grips.Sort((a, b) => a.Key.CompareTo(b.Key));
        }

        /// <summary>The colour at t: the nearest end grip outside the grips, else a blend of the two around t.</summary>
        public Color ColourAt(double t)
        {
            if (_grips.Count == 0) return Color.Black;
            if (!(t > _grips[0].Key)) return _grips[0].Value; // NaN too
            if (t >= _grips[_grips.Count - 1].Key) return _grips[_grips.Count - 1].Value;
            int i = _grips.FindIndex(g => g.Key > t);
            var a = _grips[i - 1]; var b = _grips[i];
            var f = (t - a.Key) / (b.Key - a.Key);
            int Mix(int x, int y) => (int)Math.Round(x + (y - x) * f);
            return Color.FromArgb(Mix(a.Value.A, b.Value.A), Mix(a.Value.R, b.Value.R), Mix(a.Value.G, b.Value.G), Mix(a.Value.B, b.Value.B));
        }

        /// <summary>The host opens its gradient editor here; there is none, so the gradient stays as it is.</summary>
        public void DisplayGradientEditor() { }

        public bool Write(GH_IWriter writer)
        {
            writer.SetInt32("GripCount", _grips.Count);
            for (int i = 0; i < _grips.Count; i++)
            {
                writer.SetDouble("GripParameter", i, _grips[i].Key);
                writer.SetInt32("GripColour", i, _grips[i].Value.ToArgb());
            }
            return true;
        }

        public bool Read(GH_IReader reader)
        {
            _grips.Clear();
            for (int i = 0, n = reader.GetInt32("GripCount"); i < n; i++)
                AddGrip(reader.GetDouble("GripParameter", i), Color.FromArgb(reader.GetInt32("GripColour", i)));
            return true;
        }
    }
}
