// Stand-in for the host SDK's expression editor: a WinForms dialog with the expression, its
// variables and a live preview. No user sits at it here: it answers with the text that the caller
// (the host's "answer" command or a test) says the user typed, or is cancelled.
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Grasshopper.Kernel.Expressions;

namespace Grasshopper.GUI
{
    public partial class GH_ExpressionEditor : Form
    {
        public delegate void GH_PreviewExpression(string expression);

        readonly TextBox _text = new TextBox { Dock = DockStyle.Top, Font = new Font(FontFamily.GenericMonospace, 10) };
        readonly ListBox _variables = new ListBox { Dock = DockStyle.Fill };
        readonly Label _result = new Label { Dock = DockStyle.Bottom, Height = 24 };

        public GH_ExpressionEditor()
        {
            Text = "Expression Editor";
            ClientSize = new Size(400, 240);
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 32, FlowDirection = FlowDirection.RightToLeft };
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            buttons.Controls.AddRange(new Control[] { cancel, ok });
            Controls.AddRange(new Control[] { _variables, _text, _result, buttons });
            AcceptButton = ok; CancelButton = cancel;
            _text.TextChanged += (s, e) => { Preview(); PreviewDelegate?.Invoke(_text.Text); };
        }

        public GH_PreviewExpression PreviewDelegate { get; set; }
        public Dictionary<string, GH_Variant> Variables { get; } = new Dictionary<string, GH_Variant>();
        public string Expression { get => _text.Text; set => _text.Text = value ?? ""; }

        /// <summary>Shows the variables and what the expression gives for them.</summary>
        void Preview()
        {
            _variables.Items.Clear();
            var parser = new GH_ExpressionParser();
            foreach (var v in Variables) { _variables.Items.Add($"{v.Key} = {v.Value}"); parser.AddVariableEx(v.Key, v.Value); }
            parser.CacheSymbols(GH_ExpressionSyntaxWriter.RewriteForEvaluator(_text.Text));
            try { _result.Text = "= " + parser.Evaluate(); }
            catch (System.Exception e) { _result.Text = e.Message; }
        }

        /// <summary>The user types the scripted answer and presses OK; without one the dialog is cancelled.</summary>
        public new DialogResult ShowDialog(IWin32Window owner)
        {
            var typed = Rhino.UI.FileDialogBase.NextAnswer;
            Rhino.UI.FileDialogBase.NextAnswer = null;
            if (typed == null) return DialogResult.Cancel;
            Expression = typed;
            return DialogResult.OK;
        }
    }
}
