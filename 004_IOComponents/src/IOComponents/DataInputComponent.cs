/*
 * Reads a binary data file written by the companion data output component and republishes each
 * stored block as one tree output, named from the file. The source path is set from the context
 * menu or restored by Read, and setting it replaces a file watcher. When the file changes, the
 * watcher schedules a document solution after the chosen delay, and that solution expires this
 * component. SolveInstance parses the chunk; if the stored Count differs from the current output
 * count, it schedules TopologyAdjustment, which adds or removes generic outputs and expires again
 * so the next solve fills them. The path and the delay are saved with the document.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Rhino;
using Rhino.UI;
using GH_IO.Serialization;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using IOComponents.Properties;

namespace IOComponents
{
    public sealed class DataInputComponent : GH_Component, IGH_VariableParameterComponent
    {
        /// <summary>
        /// Returned by ComponentGuid; it identifies this component type, so it has to stay the same
        /// for saved documents to find the component again.
        /// </summary>
        public static readonly Guid _inputId = new Guid("{D8033E3F-8387-4FFC-AB99-929218E8C740}");

        // Default delay is set to 0.005 seconds to group changes that happen too close together.
        private const int ShortDelay  = 5;
        /// <summary>
        /// Preset delays in milliseconds; the delay menu checks an entry only when the current
        /// delay equals one of these exactly.
        /// </summary>
        private const int MediumDelay = 500;
        private const int LongDelay   = 2000;

        /// <summary>
        /// Block count read from the last parsed file; it is -1 until a file has been read, and
        /// TopologyAdjustment does nothing while it is negative.
        /// </summary>
        private int _outputCount = -1;

        /// <summary>
        /// Archive keys for the absolute path, the path relative to the document, and the delay
        /// stored as ticks.
        /// </summary>
        const string IoDestinationKey  = "Destination";
        const string IoRelativePathKey = "RelativePath";
        const string IoDelayKey        = "UpdateDelay";

        string _sourceFile;
        /// <summary>
        /// Watcher for the current source file, owned by the SourceFile setter, which disposes it
        /// on every path change; null when no path is set or creation failed.
        /// </summary>
        GH_FileWatcher _watcher;

        public DataInputComponent()
          : base("数据输入", "Input"
                , "从一个文件中读取一堆数据。"
                , "Params", "Util")
        {
            // No path is set yet, so the message starts as the no-file text, and the delay starts
            // at the short preset.
            UpdateMessage();
            DelayOnSourceChange = TimeSpan.FromMilliseconds(ShortDelay);
        }

        /// <summary>
        /// No inputs: the source path comes from the menu and the saved document, and the outputs
        /// are created from the file contents.
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
        }

        protected override Bitmap Icon => Resources.InputData_24x24;

        public override Guid ComponentGuid => _inputId;

        public override GH_Exposure Exposure => GH_Exposure.tertiary | GH_Exposure.obscure;

        #region UI methods
        protected override void AppendAdditionalComponentMenuItems(ToolStripDropDown menu)
        {
            var sourceFile = Menu_AppendItem(menu, "来源(&S)", DestinationClicked, null, true, !string.IsNullOrEmpty(SourceFile));
            if (string.IsNullOrEmpty(SourceFile))
            {
                sourceFile.ToolTipText = "指定一个来源文件";
            }
            else
            {
                sourceFile.ToolTipText = "修改此来源:" + SourceFile;
            }

            var selectedDelayMs = -1;
            // Only delays under ten seconds are converted, so TimeSpan.MaxValue (the Never
            // setting) is never cast to int; for example, 500 ms gives 500 and checks the Medium
            // entry, while a restored delay that matches no preset checks none of the three timed
            // entries.
            if (DelayOnSourceChange.TotalSeconds < 10.0) selectedDelayMs = (int)DelayOnSourceChange.TotalMilliseconds;

            var delay  = Menu_AppendItem(menu, "延迟(&D)");
            var short_ = Menu_AppendItem(delay.DropDown, "短(&S)", ClickShort,  null, true, selectedDelayMs == ShortDelay);
            var med    = Menu_AppendItem(delay.DropDown, "中(&M)", ClickMedium, null, true, selectedDelayMs == MediumDelay);
            var long_  = Menu_AppendItem(delay.DropDown, "长(&L)", ClickLong,   null, true, selectedDelayMs == LongDelay);
            var never  = Menu_AppendItem(delay.DropDown, "永不(&N)", ClickNever,  null, true, DelayOnSourceChange == TimeSpan.MaxValue);

            short_.ToolTipText = "此电池将在源文件更改后几毫秒触发更新。";
            med.ToolTipText    = "此电池将在源文件更改后大约半秒触发更新。";
            long_.ToolTipText  = "此电池将在源文件更改后大约两秒触发更新。";
            never.ToolTipText  = "此电池将永远不会自动触发更新。";
        }

        private void ClickShort(object sender, EventArgs e)
        {
            SetDelay(TimeSpan.FromMilliseconds(ShortDelay));
        }

        private void ClickMedium(object sender, EventArgs e)
        {
            SetDelay(TimeSpan.FromMilliseconds(MediumDelay));
        }

        private void ClickLong(object sender, EventArgs e)
        {
            SetDelay(TimeSpan.FromMilliseconds(LongDelay));
        }

        private void ClickNever(object sender, EventArgs e)
        {
            SetDelay(TimeSpan.MaxValue);
        }

        /// <summary>
        /// Returns early when the delay is unchanged, so choosing the entry that is already
        /// selected adds no undo record; otherwise undo is recorded before the value changes, so
        /// undo restores the old delay.
        /// </summary>
        private void SetDelay(TimeSpan delay)
        {
            if (DelayOnSourceChange == delay) return; // No change.

            RecordUndoEvent("更新延迟");
            DelayOnSourceChange = delay;
        }

        /// <summary>
        /// Destination button has been clicked. Show the blasted file chooser!
        /// </summary>
        private void DestinationClicked(object sender, EventArgs eventArgs)
        {
            var picker = new Rhino.UI.OpenFileDialog
            {
                DefaultExt = "ghdata",
                FileName = SourceFile,
                Title = "为数据读取挑选一个位置",
                Filter = "Grasshopper数据(*.ghdata)|*.ghdata"
            };

            if (!picker.ShowOpenDialog())
                return; // User cancelled.

            var newDestination = picker.FileName;
            if (string.Equals(SourceFile, newDestination))
                return; // User chose the same name. No need to update.

            // The undo record is taken before SourceFile changes, so undo restores the previous
            // path; assigning the property also rebuilds the file watcher, and
            // ExpireSolution(true) reads the new file at once.
            RecordUndoEvent("源文件更改");
            SourceFile = newDestination;
            UpdateMessage();
            ExpireSolution(true);
        }
        #endregion

        /// <summary>
        /// This property links to the data source, it's loaded during UI definition but we need storage space when the user
        /// reloads a document data with no UI.
        /// </summary>
        public string SourceFile
        {
            get => _sourceFile;
            // Assigning the same string again returns before touching the watcher; any other
            // value, including null or empty, disposes the old watcher first, so only the current
            // path is watched.
            set
            {
                if (string.Equals(_sourceFile, value))
                    return; // No change needed

                _sourceFile = value;
                _watcher?.Dispose();
                _watcher = null;

                // Configure file-watcher
                if (string.IsNullOrEmpty(_sourceFile)) return;

                // If the watcher cannot be created, the path is still kept and the failure is
                // logged; solving still reads the file, but edits to it no longer trigger updates.
                try
                {
                    _watcher = GH_FileWatcher.CreateFileWatcher(_sourceFile, GH_FileWatcherEvents.All, FileChanged);
                    _watcher.Active = true;
                    _watcher.InvokeOnDefaultThread = true;
                }
                catch (Exception e)
                {
                    RhinoApp.WriteLine("数据输入电池的文件观察器因uri而创建失败" + _sourceFile);
                    RhinoApp.WriteLine("错误消息:" + e.Message);
                    _watcher = null;
                }
            }
        }

        /// <summary>
        /// Called on each watched change. Outside a document there is nothing to schedule, so the
        /// component is expired directly; inside one, a solution is scheduled after the current
        /// delay, and ScheduleCallback expires the component then.
        /// </summary>
        private void FileChanged(GH_FileWatcher sender, string filename, WatcherChangeTypes change)
        {
            var ghDocument = OnPingDocument();
            if (ghDocument == null)
            {
                ExpireSolution(false);
                return;
            }

            // TimeSpan.MaxValue cannot be represented as int milliseconds, so the Never setting
            // passes int.MaxValue as the delay instead.
            if (DelayOnSourceChange == TimeSpan.MaxValue)
                ghDocument.ScheduleSolution(int.MaxValue, ScheduleCallback);
            else
                ghDocument.ScheduleSolution((int)DelayOnSourceChange.TotalMilliseconds, ScheduleCallback);
        }

        private void ScheduleCallback(GH_Document document)
        {
            ExpireSolution(false);
        }

        /// <summary>
        /// This property links to the delay time before the component starts reading.
        /// </summary>
        public TimeSpan DelayOnSourceChange { get; set; }

        /// <summary>
        /// Warns and sets no data when the path is blank or the file is missing; read failures and
        /// a chunk with no items are reported as errors.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess access)
        {
            access.DisableGapLogic();

            if (string.IsNullOrWhiteSpace(SourceFile))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无源文件被指定。");
                return;
            }

            if (!File.Exists(SourceFile))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "源文件位置不存在:" + SourceFile);
                return;
            }

            // Read raw data
            byte[] fileData;
            try
            {
                fileData = File.ReadAllBytes(SourceFile);
            }
            catch (Exception e)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, e.Message);
                return;
            }

            var gooChunk = new GH_LooseChunk("Grasshopper Data");
            // The file is expected to hold an integer Count and Block chunks indexed from 0, each
            // with Name, Empty and, when not empty, a Data child holding the tree.
            gooChunk.Deserialize_Binary(fileData);

            if (gooChunk.ItemCount == 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "来源数据文件是损坏的。");
                return;
            }

            // Kept in a field so that TopologyAdjustment, which runs later from a scheduled
            // callback, knows how many outputs to build.
            _outputCount = gooChunk.GetInt32("Count");

            // Outputs are not added or removed inside this solve: the change is scheduled 5 ms
            // later, and this pass sets no data. For example, a file with Count 3 read by a
            // component with 1 output schedules the adjustment, which adds 2 outputs and expires,
            // so the next solve fills all 3.
            if (_outputCount != Params.Output.Count)
            {
                var doc = OnPingDocument();
                doc?.ScheduleSolution(5, TopologyAdjustment);
                return;
            }

            // Output parameter data.
            for (var i = 0; i < _outputCount; i++)
            {
                var tree      = new GH_Structure<IGH_Goo>();
                var blockNode = gooChunk.FindChunk("Block", i);

                if (blockNode == null)
                {
                    // A missing block, such as one the output component skipped for an unnamed
                    // input, yields an output named ? with an empty tree, so the later indices
                    // stay aligned.
                    Params.Output[i].NickName = "?";
                    access.SetDataTree(i, tree);
                    continue;
                }

                var name      = blockNode.GetString("Name");
                var empty     = blockNode.GetBoolean("Empty");

                Params.Output[i].NickName = name;

                // When Data is missing or cannot be read, an error is added, but the output still
                // receives the tree, which may be empty or only partly filled.
                if (!empty)
                {
                    var dataNode = blockNode.FindChunk("Data");
                    if (dataNode == null)
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "来源文件是损坏的。");
                    }
                    else if (!tree.Read(dataNode))
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "数据无法被反序列化。");
                    }
                }

                access.SetDataTree(i, tree);
            }
        }

        private void TopologyAdjustment(GH_Document ghDocument)
        {
            // No file has been read yet, so the outputs are left as they are.
            if (_outputCount < 0) return;

            // Surplus outputs are removed from the end, so the first outputs and their wires are
            // kept.
            while (Params.Output.Count > _outputCount)
                Params.UnregisterOutputParameter(Params.Output[Params.Output.Count - 1]);

            while (Params.Output.Count < _outputCount)
                Params.RegisterOutputParam(new Param_GenericObject());

            // New parameters get their names, tree access and locked nicknames here;
            // OnParametersChanged then updates the layout, and the expire runs SolveInstance again
            // with matching counts.
            VariableParameterMaintenance();
            Params.OnParametersChanged();
            ExpireSolution(false);
        }

        #region IGH_VariableParameterComponent Members
        /// <summary>
        /// Users cannot add or remove outputs; only TopologyAdjustment changes their number, to
        /// match the file.
        /// </summary>
        public bool CanInsertParameter(GH_ParameterSide side, int index) => false;

        public bool CanRemoveParameter(GH_ParameterSide side, int index) => false;

        public IGH_Param CreateParameter(GH_ParameterSide side, int index) => new Param_GenericObject
        {
            NickName = string.Empty
        };

        public bool DestroyParameter(GH_ParameterSide side, int index) => true;

        /// <summary>
        /// Nicknames are locked because SolveInstance overwrites them with the block names stored
        /// in the file.
        /// </summary>
        public void VariableParameterMaintenance()
        {
            for (var i = 0; i < Params.Output.Count; i++)
            {
                var param           = Params.Output[i];
                param.Name = "数据输出";
                param.Description = "从此文件读取数据";
                param.Access        = GH_ParamAccess.tree;
                ((IGH_ActiveObject)param).MutableNickName = false;
            }
        }
        #endregion

        private void UpdateMessage()
        {
            if (string.IsNullOrEmpty(SourceFile))
                Message = "无文件";
            else
                Message = Path.GetFileNameWithoutExtension(SourceFile);
        }

        #region Serialization
        public override bool Write(GH_IWriter writer)
        {
            writer.SetString(IoDestinationKey, SourceFile);
            // The delay is stored as ticks, so any value, including TimeSpan.MaxValue, reads back
            // exactly.
            writer.SetInt64(IoDelayKey, DelayOnSourceChange.Ticks);

            if (!string.IsNullOrWhiteSpace(SourceFile))
            {
                try
                {
                    // A relative path is also saved when possible; a failure is only logged, which
                    // leaves the absolute value for Read to fall back on.
                    writer.SetPath(IoRelativePathKey, SourceFile, writer.ArchiveLocation);
                }
                catch
                {
                    RhinoApp.WriteLine("数据输入电池具有无效源文件:" + SourceFile);
                }
            }

            return base.Write(writer);
        }

        public override bool Read(GH_IReader reader)
        {
            if (reader.ItemExists(IoRelativePathKey))
            {
                var parts = reader.GetPath(IoRelativePathKey, reader.ArchiveLocation);
                // A one-element result is used as is; with more elements, the second one is taken.
                // Assigning SourceFile here also creates the file watcher.
                SourceFile = parts.Length == 1 ? parts[0] : parts[1];
            }
            else
            {
                SourceFile = reader.GetString(IoDestinationKey);
            }

            // Files without a stored delay keep the constructor default.
            if (reader.ItemExists(IoDelayKey))
            {
                DelayOnSourceChange = TimeSpan.FromTicks(reader.GetInt64(IoDelayKey));
            }

            UpdateMessage();
            return base.Read(reader);
        }
        #endregion
    }
}
