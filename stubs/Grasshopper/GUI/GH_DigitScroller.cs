// Stand-in for the host SDK's digit scroller: a numeric control for menus that reports each new value.
using System;
using System.Windows.Forms;

namespace Grasshopper.GUI.Base
{
    public enum GH_DigitAlign { Over, Under }

    public partial class GH_DigitScrollerEventArgs : EventArgs
    {
        public GH_DigitScrollerEventArgs(decimal value) { Value = value; }
        public decimal Value { get; }
    }

    public partial class GH_DigitScroller : Control
    {
        decimal _value;
        public decimal MinimumValue { get; set; }
        public decimal MaximumValue { get; set; } = decimal.MaxValue;
        public int Digits { get; set; }
        public int DecimalPlaces { get; set; }
        public bool AllowRadixDrag { get; set; }
        public bool AllowTextInput { get; set; }
        public GH_DigitAlign DigitAlign { get; set; }
        public string Prefix { get; set; }
        public string Suffix { get; set; }
        public event EventHandler<GH_DigitScrollerEventArgs> ValueChanged;

        /// <summary>The value, limited to the range and rounded to the decimal places; a change is reported.</summary>
        public decimal Value
        {
            get => _value;
            set
            {
                var v = Math.Round(Math.Max(MinimumValue, Math.Min(MaximumValue, value)), DecimalPlaces);
                if (v == _value) return;
                _value = v;
                ValueChanged?.Invoke(this, new GH_DigitScrollerEventArgs(v));
            }
        }
    }
}
