// Stand-in for the host SDK's colour gradient: grips of colours at parameters, blended linearly.
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using GH_IO.Serialization;

namespace Grasshopper.GUI.Gradient
{
    public partial class GH_Gradient
    {
        readonly List<(double t, Color left, Color right)> _grips = new List<(double, Color, Color)>();

        public int GripCount => _grips.Count;
        public void AddGrip(double t, Color colour) => AddGrip(t, colour, colour);
        public void AddGrip(double t, Color left, Color right)
        {
            _grips.Add((t, left, right));
            _grips.Sort((a, b) => a.t.CompareTo(b.t));
        }

        /// <summary>The colour at t: the end colours outside the grips, a linear blend between two grips.</summary>
        public Color ColourAt(double t)
        {
            if (_grips.Count == 0) return Color.Black;
            if (t <= _grips[0].t) return _grips[0].left;
            for (int i = 1; i < _grips.Count; i++)
            {
                if (t > _grips[i].t) continue;
                var (a, b) = (_grips[i - 1], _grips[i]);
                double f = (t - a.t) / (b.t - a.t);
                int Mix(int x, int y) => (int)System.Math.Round(x + (y - x) * f);
                return Color.FromArgb(Mix(a.right.A, b.left.A), Mix(a.right.R, b.left.R), Mix(a.right.G, b.left.G), Mix(a.right.B, b.left.B));
            }
            return _grips[_grips.Count - 1].right;
        }

        /// <summary>No canvas here: the editor opens no window and leaves the gradient as it is.</summary>
        public void DisplayGradientEditor() { }

        public bool Write(GH_IWriter writer)
        {
            writer.SetInt32("GripCount", _grips.Count);
            for (int i = 0; i < _grips.Count; i++)
            {
                var g = writer.CreateChunk("Grip", i);
                g.SetDouble("t", _grips[i].t);
                g.SetDrawingColor("left", _grips[i].left);
                g.SetDrawingColor("right", _grips[i].right);
            }
            return true;
        }

        public bool Read(GH_IReader reader)
        {
            _grips.Clear();
            for (int i = 0; i < reader.GetInt32("GripCount"); i++)
            {
                var g = reader.FindChunk("Grip", i);
                AddGrip(g.GetDouble("t"), g.GetDrawingColor("left"), g.GetDrawingColor("right"));
            }
            return true;
        }
    }
}
