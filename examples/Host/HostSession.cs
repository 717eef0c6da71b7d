// The host's part, on the stand-in SDK: load the part libraries, place components, feed them
// text as a panel would, wire them, click their menus, copy them through an archive, draw them,
// and print what each solution gives.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using GH_IO.Serialization;
using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;

namespace Host
{
    public class HostSession
    {
        public static readonly string[] PartAssemblies =
        {
            "CurveComponents", "FieldComponents", "AllaTo", "IOComponents",
            "MathComponents", "TriangulationComponents", "VectorComponents", "XformComponents",
        };

        static bool _loaded;

        public GH_Document Document { get; } = new GH_Document();
        public Dictionary<string, IGH_DocumentObject> Objects { get; } = new Dictionary<string, IGH_DocumentObject>();
        readonly Dictionary<IGH_Param, Param_String> _panels = new Dictionary<IGH_Param, Param_String>();
        readonly TextWriter _out;

        /// <summary>A session opens the editor window and its canvas on this session's document, as the host does at start.</summary>
        public HostSession(TextWriter output)
        {
            _out = output;
            LoadLibraries();
            if (Instances.DocumentEditor == null) Instances.DocumentEditor = new Grasshopper.GUI.GH_DocumentEditor();
            GC.KeepAlive(Instances.DocumentEditor.Handle);
            Instances.ActiveCanvas = new Grasshopper.GUI.Canvas.GH_Canvas { Document = Document };
            _dialogs.Tick += (s, e) => AnswerDialog();
            _dialogs.Start();
        }

        readonly Queue<string> _dialogAnswers = new Queue<string>();
        readonly Timer _dialogs = new Timer { Interval = 50 };

        Form _waiting;
        DateTime _since;

        /// <summary>Answers a modal window that is open: picks the queued text in its list or types it into its
        /// text box, then presses OK; "cancel", or no queued answer within two seconds, closes it as cancelled.</summary>
        void AnswerDialog()
        {
            var form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal && f.Visible);
            if (form != _waiting) { _waiting = form; _since = DateTime.Now; }
            if (form == null || (_dialogAnswers.Count == 0 && DateTime.Now - _since < TimeSpan.FromSeconds(2))) return;
            var answer = _dialogAnswers.Count > 0 ? _dialogAnswers.Dequeue() : "cancel";
            _out.WriteLine($"dialog: {form.Text} <- {answer}");
            if (answer == "cancel") { form.DialogResult = DialogResult.Cancel; return; }
            var controls = All(form).ToList();
            var list = controls.OfType<ListControl>().FirstOrDefault(c => c is ComboBox b ? b.Items.Cast<object>().Any(i => i.ToString() == answer)
                : c is ListBox l && l.Items.Cast<object>().Any(i => i.ToString() == answer));
            if (list is ComboBox combo) combo.SelectedItem = combo.Items.Cast<object>().First(i => i.ToString() == answer);
            else if (list is ListBox box) box.SelectedItem = box.Items.Cast<object>().First(i => i.ToString() == answer);
            else if (answer.Length > 0 && controls.OfType<TextBoxBase>().FirstOrDefault() is TextBoxBase text) text.Text = answer;
            var ok = form.AcceptButton as Button ?? controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "OK" || b.Text == "确定");
            if (ok != null) ok.PerformClick(); else form.DialogResult = DialogResult.OK;
        }

        static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

        /// <summary>Loads each part assembly found beside the host, runs its loading hooks and registers its object classes.</summary>
        public static void LoadLibraries()
        {
            if (_loaded) return;
            _loaded = true;
            foreach (var name in PartAssemblies)
            {
                Type[] types;
                try { types = Assembly.Load(name).GetTypes(); }
                catch (FileNotFoundException) { continue; }
                var proceed = types.Where(t => typeof(GH_AssemblyPriority).IsAssignableFrom(t) && !t.IsAbstract)
                    .All(t => ((GH_AssemblyPriority)Activator.CreateInstance(t)).PriorityLoad() == GH_LoadingInstruction.Proceed);
                if (!proceed) continue;
                foreach (var t in types.Where(t => typeof(GH_AssemblyInfo).IsAssignableFrom(t) && !t.IsAbstract))
                    Instances.ComponentServer.Libraries.Add((GH_AssemblyInfo)Activator.CreateInstance(t));
                Instances.ComponentServer.ObjectTypes.AddRange(types.Where(t => Placeable(t, typeof(IGH_DocumentObject))));
            }
            // The host's own parameters can be placed too, as from its toolbar; the listing shows the parts' classes.
            Instances.ComponentServer.ObjectTypes.AddRange(typeof(GH_Component).Assembly.GetTypes().Where(t => Placeable(t, typeof(IGH_Param))));
        }

        static bool Placeable(Type t, Type kind) =>
            t.IsPublic && !t.IsAbstract && kind.IsAssignableFrom(t) && t.GetConstructor(Type.EmptyTypes) != null;

        public static void List(TextWriter o)
        {
            LoadLibraries();
            foreach (var lib in Instances.ComponentServer.Libraries)
                o.WriteLine($"library {lib.GetType().Assembly.GetName().Name}: {lib.Name} {lib.Version} [{lib.Id}] by {lib.AuthorName} - {lib.Description}");
            foreach (var group in Instances.ComponentServer.ObjectTypes.GroupBy(t => t.Assembly.GetName().Name).Where(g => PartAssemblies.Contains(g.Key)))
            {
                o.WriteLine($"assembly {group.Key}: {group.Count()} objects");
                foreach (var t in group)
                {
                    var obj = (IGH_DocumentObject)Activator.CreateInstance(t);
                    o.WriteLine($"  {t.FullName} | {obj.Name} | {obj.NickName} | {obj.Category} | {obj.SubCategory} | {obj.Exposure}{(obj.Obsolete ? " | obsolete" : "")}");
                }
            }
        }

        /// <summary>Runs a script: one command a line, '#' starts a comment.</summary>
        public void Run(TextReader script)
        {
            string line;
            while ((line = script.ReadLine()) != null)
            {
                line = line.Trim();
                if (line.Length == 0 || line.StartsWith("#")) continue;
                _out.WriteLine("> " + line);
                try { Execute(line); }
                catch (Exception e) when (!(e is OutOfMemoryException)) { _out.WriteLine("! " + e.GetType().Name + ": " + e.Message); }
            }
        }

        public void Execute(string line)
        {
            var words = line.Split(new[] { ' ' }, 3, StringSplitOptions.RemoveEmptyEntries);
            string Arg(int i) => i < words.Length ? words[i] : throw new ArgumentException("missing argument in: " + line);
            switch (words[0])
            {
                case "place": Place(Arg(1), Arg(2)); break;
                case "set": Set(Arg(1), words.Length > 2 ? words[2] : string.Empty); break;
                case "wire": Wire(Arg(2), Arg(1)); break;
                case "dialog": _dialogAnswers.Enqueue(words.Length > 1 ? line.Substring(line.IndexOf(' ') + 1) : ""); return;
                case "answer": Rhino.UI.FileDialogBase.NextAnswer = Arg(1) + (words.Length > 2 ? " " + words[2] : ""); break;
                case "menu": Menu(Arg(1), Arg(2)); break;
                case "mainmenu": MainMenu(Arg(1) + (words.Length > 2 ? " " + words[2] : "")); break;
                case "copy": Copy(Arg(1), Arg(2)); break;
                case "insert": Insert(Arg(1), Arg(2)); break;
                case "rename": Param(Arg(1), false).NickName = Arg(2); break;
                case "open": Open(Arg(1)); break;
                case "draw": Draw(Arg(1)); return;
                default: throw new ArgumentException("unknown command " + words[0]);
            }
            Document.NewSolution(false);
            Print();
        }

        public IGH_DocumentObject Place(string id, string className)
        {
            var obj = Instances.ComponentServer.EmitObject(className) ?? throw new ArgumentException("no object class " + className);
            Objects[id] = obj;
            Document.AddObject(obj, false);
            return obj;
        }

        /// <summary>Finds "id.param" (by index, nickname or name) among a component's inputs or outputs.</summary>
        public IGH_Param Param(string reference, bool output)
        {
            var parts = reference.Split(new[] { '.' }, 2);
            var obj = Objects[parts[0]];
            if (obj is IGH_Param floating) return floating;
            var list = output ? ((IGH_Component)obj).Params.Output : ((IGH_Component)obj).Params.Input;
            if (parts.Length == 1) return list[0];
            return int.TryParse(parts[1], out var i) ? list[i]
                : list.FirstOrDefault(p => p.NickName == parts[1]) ?? list.First(p => p.Name == parts[1]);
        }

        /// <summary>Gives an input the text of a panel wired to it: items split by '|'.</summary>
        public void Set(string input, string text)
        {
            var param = Param(input, false);
            if (!_panels.TryGetValue(param, out var panel))
            {
                _panels[param] = panel = new Param_String();
                Document.AddObject(panel, false);
                param.AddSource(panel);
            }
            panel.SetPersistentData(text.Split('|').Select(s => (object)s.Trim()).ToArray());
            panel.ExpireSolution(false);
        }

        public void Wire(string input, string output)
        {
            var target = Param(input, false);
            target.AddSource(Param(output, true));
            target.ExpireSolution(false);
        }

        /// <summary>Clicks a context-menu item of an object or of a component's input ("id.input"); submenu items are written "item > sub item"; "item > text" types into the item's text box.</summary>
        public void Menu(string id, string path)
        {
            var menu = new ToolStripDropDown();
            (Objects.TryGetValue(id, out var obj) ? obj : Param(id, false)).AppendMenuItems(menu);
            Click(menu.Items, path);
        }

        /// <summary>Clicks an item of the editor's main menu; plug-ins add theirs while loading, so the first step may take a moment to appear.</summary>
        public void MainMenu(string path)
        {
            var items = Instances.DocumentEditor.MainMenuStrip.Items;
            var first = path.Split('>')[0].Trim();
            for (var wait = 0; wait < 100 && Item(items, first) == null; wait++)
                System.Threading.Thread.Sleep(100);
            Click(items, path);
        }

        /// <summary>The item of that text, or else the one whose text begins with it (a busy mark may follow a label).</summary>
        static ToolStripMenuItem Item(ToolStripItemCollection items, string text)
        {
            var all = items.OfType<ToolStripMenuItem>().ToList();
            return all.FirstOrDefault(i => i.Text == text || i.Text.Replace("&", "") == text)
                ?? all.FirstOrDefault(i => i.Text.Replace("&", "").StartsWith(text.Replace("&", "")));
        }

        void Click(ToolStripItemCollection items, string path)
        {
            ToolStripMenuItem found = null;
            foreach (var step in path.Split('>').Select(s => s.Trim()))
            {
                // A step below an item that holds a text box is typed into the box.
                var box = items.OfType<ToolStripTextBox>().FirstOrDefault();
                if (box != null)
                {
                    box.Text = step;
                    // Typing ends with Enter: the box raises its key event as a keyboard would.
                    typeof(ToolStripControlHost).GetMethod("OnKeyDown", BindingFlags.Instance | BindingFlags.NonPublic)
                        .Invoke(box, new object[] { new KeyEventArgs(Keys.Enter) });
                    return;
                }
                found = Item(items, step) ?? throw new ArgumentException("no menu item " + step);
                items = found.DropDownItems;
            }
            found.PerformClick();
        }

        /// <summary>Double-clicks an object on the canvas; a dialog it opens answers with the "answer" text.</summary>
        public void Open(string id)
        {
            var a = Objects[id].Attributes;
            var e = new Grasshopper.GUI.GH_CanvasMouseEvent(a.Pivot, MouseButtons.Left);
            if (a is GH_Attributes<IGH_Component> c) c.RespondToMouseDoubleClick(null, e);
            else if (a is GH_Attributes<IGH_Param> p) p.RespondToMouseDoubleClick(null, e);
            else a.GetType().GetMethod("RespondToMouseDoubleClick")?.Invoke(a, new object[] { null, e });
        }

        /// <summary>Adds an input or output to a variable-parameter component, as the canvas's zoomable interface does.</summary>
        public void Insert(string id, string side)
        {
            var c = (IGH_Component)Objects[id];
            if (c is IGH_VarParamComponent old)
            {
                // The older generation adds through the canvas's parameter manager.
                var manager = new Grasshopper.GUI.GH_VariableParameterManager(old, side == "output" ? GH_VarParamSide.Output : GH_VarParamSide.Input);
                if (!manager.AddParameter()) throw new InvalidOperationException($"{id} takes no new {side}");
                return;
            }
            var v = (IGH_VariableParameterComponent)c;
            var s = side == "output" ? GH_ParameterSide.Output : GH_ParameterSide.Input;
            var index = (s == GH_ParameterSide.Input ? c.Params.Input : c.Params.Output).Count;
            if (!v.CanInsertParameter(s, index)) throw new InvalidOperationException($"{id} takes no new {side}");
            var p = v.CreateParameter(s, index);
            if (s == GH_ParameterSide.Input) c.Params.RegisterInputParam(p, index); else c.Params.RegisterOutputParam(p, index);
            v.VariableParameterMaintenance();
            c.Params.OnParametersChanged();
            c.ExpireSolution(false);
        }

        /// <summary>Writes an object to an archive file and reads it into a new instance, as save and open do.</summary>
        public IGH_DocumentObject Copy(string newId, string id)
        {
            var file = Path.Combine(Path.GetTempPath(), "host-copy-" + Guid.NewGuid() + ".ghx");
            var archive = new GH_Archive();
            Objects[id].Write(archive.GetRootNode.CreateChunk("Object"));
            archive.WriteToFile(file, true, false);
            var read = new GH_Archive();
            read.ReadFromFile(file);
            File.Delete(file);
            var copy = (IGH_DocumentObject)Activator.CreateInstance(Objects[id].GetType());
            copy.Read(read.RootNode.FindChunk("Object"));
            Objects[newId] = copy;
            Document.AddObject(copy, false);
            return copy;
        }

        public void Draw(string id)
        {
            var args = new GH_PreviewArgs(new Rhino.Display.DisplayPipeline(_out));
            var obj = (IGH_PreviewObject)Objects[id];
            obj.DrawViewportWires(args);
            obj.DrawViewportMeshes(args);
        }

        public void Print()
        {
            foreach (var kv in Objects)
            {
                var c = kv.Value as IGH_Component;
                var a = kv.Value as IGH_ActiveObject; // canvas objects that are no component or parameter have no messages or data
                _out.WriteLine($"[{kv.Key}] {kv.Value.GetType().Name}{(c?.Message != null ? " (" + c.Message + ")" : "")}");
                foreach (var level in new[] { GH_RuntimeMessageLevel.Error, GH_RuntimeMessageLevel.Warning, GH_RuntimeMessageLevel.Remark })
                    foreach (var m in a?.RuntimeMessages(level) ?? new string[0]) _out.WriteLine($"  {level}: {m}");
                var outputs = c != null ? c.Params.Output : kv.Value is IGH_Param param ? new List<IGH_Param> { param } : new List<IGH_Param>();
                foreach (var p in outputs)
                {
                    _out.WriteLine($"  out {p.NickName}:");
                    foreach (var path in p.VolatileData.Paths)
                    {
                        var branch = p.VolatileData.get_Branch(path);
                        _out.WriteLine($"    {path} ({branch.Count})");
                        foreach (var item in branch) _out.WriteLine("      " + (item?.ToString() ?? "<null>"));
                    }
                }
            }
        }
    }
}
