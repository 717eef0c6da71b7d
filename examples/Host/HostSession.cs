// The host's part, on the stand-in SDK: load the part libraries, place components, feed them
// text as a panel would, wire them, click their menus, copy them through an archive, draw them,
// and print what each solution gives. As the real host's single window thread does, one thread
// owns the editor window and runs the loading hooks, every command and all work that other
// threads hand to the window; after a command the host waits for that work before it prints.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Threading;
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
        static Thread _window;

        public GH_Document Document { get; } = new GH_Document();
        public Dictionary<string, IGH_DocumentObject> Objects { get; } = new Dictionary<string, IGH_DocumentObject>();
        readonly Dictionary<IGH_Param, Param_String> _panels = new Dictionary<IGH_Param, Param_String>();
        readonly TextWriter _out;

        /// <summary>A session opens the editor window and its canvas on this session's document, as the host does at start;
        /// the plug-ins' start-up work has ended before it takes the first command.</summary>
        public HostSession(TextWriter output)
        {
            _out = output;
            StartWindowThread();
            OnWindow(() =>
            {
                Instances.ActiveCanvas = new Grasshopper.GUI.Canvas.GH_Canvas { Document = Document };
                _dialogs.Tick += (s, e) => AnswerDialog();
                _dialogs.Start();
            });
            AwaitBackgroundWork();
        }

        /// <summary>Starts the window thread once: it loads the libraries, opens the editor window and runs its message loop.</summary>
        static void StartWindowThread()
        {
            if (_window != null) return;
            var ready = new ManualResetEventSlim();
            _window = new Thread(() =>
            {
                LoadLibraries();
                Instances.DocumentEditor = new Grasshopper.GUI.GH_DocumentEditor();
                GC.KeepAlive(Instances.DocumentEditor.Handle);
                ready.Set();
                Application.Run();
            }) { IsBackground = true, Name = "window" };
            _window.SetApartmentState(ApartmentState.STA);
            _window.Start();
            ready.Wait();
        }

        /// <summary>Runs an action on the window thread and hands on what it throws.</summary>
        static void OnWindow(Action action)
        {
            ExceptionDispatchInfo error = null;
            Instances.DocumentEditor.Invoke(new Action(() =>
            {
                try { action(); }
                catch (Exception e) { error = ExceptionDispatchInfo.Capture(e); }
            }));
            error?.Throw();
        }

        static readonly object WorkQueue = typeof(ThreadPool).Assembly.GetType("System.Threading.ThreadPoolGlobals")?
            .GetField("workQueue", BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic)?.GetValue(null);
        static readonly FieldInfo Requests = WorkQueue?.GetType().GetField("numOutstandingThreadRequests", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);

        /// <summary>Waits until no work queued to or running on the thread pool is left (but the caller's own thread);
        /// the window thread meanwhile runs what that work hands to it.</summary>
        static void AwaitBackgroundWork()
        {
            var own = Thread.CurrentThread.IsThreadPoolThread ? 1 : 0;
            ThreadPool.GetMaxThreads(out var max, out _);
            for (var quiet = 0; quiet < 2; Thread.Sleep(10))
            {
                ThreadPool.GetAvailableThreads(out var free, out _);
                var busy = max - free - own + (int)(Requests?.GetValue(WorkQueue) ?? 0);
                quiet = busy > 0 ? 0 : quiet + 1;
            }
        }

        readonly Queue<string> _dialogAnswers = new Queue<string>();
        readonly System.Windows.Forms.Timer _dialogs = new System.Windows.Forms.Timer { Interval = 50 };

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

        /// <summary>Runs one command on the window thread, waits for the background work it started, then solves and prints.</summary>
        public void Execute(string line)
        {
            var solve = false;
            OnWindow(() => solve = Command(line));
            if (!solve) return;
            AwaitBackgroundWork();
            OnWindow(() =>
            {
                Document.NewSolution(false);
                Print();
            });
        }

        bool Command(string line)
        {
            var words = line.Split(new[] { ' ' }, 3, StringSplitOptions.RemoveEmptyEntries);
            string Arg(int i) => i < words.Length ? words[i] : throw new ArgumentException("missing argument in: " + line);
            switch (words[0])
            {
                case "place": Place(Arg(1), Arg(2)); break;
                case "set": Set(Arg(1), words.Length > 2 ? words[2] : string.Empty); break;
                case "wire": Wire(Arg(2), Arg(1)); break;
                case "dialog": _dialogAnswers.Enqueue(words.Length > 1 ? line.Substring(line.IndexOf(' ') + 1) : ""); return false;
                case "answer": Rhino.UI.FileDialogBase.NextAnswer = Arg(1) + (words.Length > 2 ? " " + words[2] : ""); break;
                case "menu": Menu(Arg(1), Arg(2)); break;
                case "mainmenu": MainMenu(Arg(1) + (words.Length > 2 ? " " + words[2] : "")); break;
                case "copy": Copy(Arg(1), Arg(2)); break;
                case "insert": Insert(Arg(1), Arg(2)); break;
                case "rename": Param(Arg(1), false).NickName = Arg(2); break;
                case "open": Open(Arg(1)); break;
                case "click": ClickAt(Arg(1), Arg(2)); break;
                case "draw": Draw(Arg(1)); return false;
                default: throw new ArgumentException("unknown command " + words[0]);
            }
            Document.NewSolution(false);
            return true;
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

        /// <summary>Clicks an item of the editor's main menu.</summary>
        public void MainMenu(string path) => Click(Instances.DocumentEditor.MainMenuStrip.Items, path);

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

        /// <summary>Double-clicks an object on the canvas, laid out as the canvas shows it; a dialog it opens answers with the "answer" text.</summary>
        public void Open(string id)
        {
            var a = Objects[id].Attributes;
            a.PerformLayout();
            var e = new Grasshopper.GUI.GH_CanvasMouseEvent(a.Pivot, MouseButtons.Left);
            if (a is GH_Attributes<IGH_Component> c) c.RespondToMouseDoubleClick(null, e);
            else if (a is GH_Attributes<IGH_Param> p) p.RespondToMouseDoubleClick(null, e);
            else a.GetType().GetMethod("RespondToMouseDoubleClick")?.Invoke(a, new object[] { null, e });
        }

        /// <summary>Clicks (mouse down, then up) an object on the canvas at "x,y" from the top left corner of its laid-out box.</summary>
        public void ClickAt(string id, string at)
        {
            var a = Objects[id].Attributes;
            a.PerformLayout();
            var xy = at.Split(',').Select(v => float.Parse(v, System.Globalization.CultureInfo.InvariantCulture)).ToArray();
            var e = new Grasshopper.GUI.GH_CanvasMouseEvent(new System.Drawing.PointF(a.Bounds.X + xy[0], a.Bounds.Y + xy[1]), MouseButtons.Left);
            foreach (var respond in new[] { "RespondToMouseDown", "RespondToMouseUp" })
                a.GetType().GetMethod(respond).Invoke(a, new object[] { null, e });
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
