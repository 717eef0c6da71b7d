// Stand-in for the host SDK's editor controls: the number scroller, the menu text box and the
// document editor window, as real WinForms controls without the host's drawing.
using System;
using System.Windows.Forms;
using Grasshopper.GUI.Base;

namespace Grasshopper.GUI.Base
{
    public enum GH_DigitAlign { Left, Center, Right, Over }

    public partial class GH_DigitScrollerEventArgs : EventArgs
    {
        public GH_DigitScrollerEventArgs(decimal value, bool intermediate) { Value = value; Intermediate = intermediate; }
        public decimal Value { get; }
        public bool Intermediate { get; }
    }
}

namespace Grasshopper.GUI
{
    /// <summary>A number entry with limits and a fixed count of decimals; shows prefix, value and suffix.</summary>
    public partial class GH_DigitScroller : Control
    {
        public delegate void ValueChangedEventHandler(object sender, GH_DigitScrollerEventArgs e);
        public new event ValueChangedEventHandler ValueChanged;
        decimal _value;
        public decimal MinimumValue { get; set; } = decimal.MinValue;
        public decimal MaximumValue { get; set; } = decimal.MaxValue;
        public int Digits { get; set; } = 4;
        public int DecimalPlaces { get; set; }
        public int Radix { get; set; }
        public bool AllowRadixDrag { get; set; }
        public bool AllowTextInput { get; set; }
        public GH_DigitAlign DigitAlign { get; set; }
        public string Prefix { get; set; }
        public string Suffix { get; set; }
        public decimal Value
        {
            get => _value;
            set
            {
                var v = Math.Round(Math.Max(MinimumValue, Math.Min(MaximumValue, value)), DecimalPlaces);
                if (v == _value) return;
                _value = v;
                Text = Prefix + v + Suffix;
                ValueChanged?.Invoke(this, new GH_DigitScrollerEventArgs(v, false));
            }
        }
    }

    /// <summary>A text box placed in a menu, with key and text callbacks.</summary>
    public partial class GH_MenuTextBox
    {
        public delegate void KeyDownEventHandler(GH_MenuTextBox sender, KeyEventArgs e);
        public delegate void TextChangedEventHandler(GH_MenuTextBox sender, string newText);
        public GH_MenuTextBox(ToolStrip menu, string text, bool lockOnFocus)
        {
            TextBox = new ToolStripTextBox { Text = text };
            menu.Items.Add(TextBox);
            TextBox.KeyDown += (s, e) => KeyDown?.Invoke(this, e);
            TextBox.TextChanged += (s, e) => TextChanged?.Invoke(this, Text);
        }
        public ToolStripTextBox TextBox { get; }
        public string Text { get => TextBox.Text; set => TextBox.Text = value; }
        public string ToolTipText { get => TextBox.ToolTipText; set => TextBox.ToolTipText = value; }
        public event KeyDownEventHandler KeyDown;
        public event TextChangedEventHandler TextChanged;
    }

    /// <summary>The editor window of the host; the stand-in has none unless a host sets one.</summary>
    public partial class GH_DocumentEditor : Form
    {
        public void SetStatusBarEvent(Kernel.GH_RuntimeMessage message) => Text = message.Message;
    }
}

namespace Grasshopper.Kernel
{
    public partial class GH_RuntimeMessage
    {
        public GH_RuntimeMessage(string message) : this(message, GH_RuntimeMessageLevel.Remark) { }
        public GH_RuntimeMessage(string message, GH_RuntimeMessageLevel level) { Message = message; Level = level; }
        public string Message { get; }
        public GH_RuntimeMessageLevel Level { get; }
    }
}

namespace Grasshopper
{
    public static partial class Instances
    {
        /// <summary>No canvas or editor window exists here: these stay null unless a host sets them.</summary>
        public static GUI.Canvas.GH_Canvas ActiveCanvas { get; set; }
        public static GUI.GH_DocumentEditor DocumentEditor { get; set; }
        public static void InvalidateCanvas() => ActiveCanvas?.Invalidate();
        public static void RedrawAll() => InvalidateCanvas();
    }
}
