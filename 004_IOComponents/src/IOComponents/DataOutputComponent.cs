/*
 * Writes the trees arriving at a variable number of inputs into one binary file, at a path chosen
 * from the context menu, in the layout the data input component reads back. SolveInstance builds a
 * chunk holding the input count and one Block per named input; each Block carries the input's
 * nickname, an empty flag and the serialized tree. The file is overwritten on every solution. The
 * path is saved with the document in both absolute and relative form, and Read prefers the
 * relative one.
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
    public sealed class DataOutputComponent : GH_Component, IGH_VariableParameterComponent
    {
        public static readonly Guid _outputId = new Guid("{DCD23728-8E0E-4241-94B3-7CC3985031DD}");

        const string IoDestinationKey  = "Destination";
        const string IoRelativePathKey = "RelativePath";

        public DataOutputComponent( )
          : base("数据输出", "Output"
                , "将一堆数据写入一个文件。"
                , "Params", "Util")
        {
            UpdateMessage();
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Starts with one unnamed tree input; VariableParameterMaintenance gives it a unique
            // letter nickname.
            pManager.AddGenericParameter(string.Empty, string.Empty, string.Empty, GH_ParamAccess.tree);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
        }

        protected override Bitmap Icon => Resources.OutputData_24x24;

        public override Guid ComponentGuid => _outputId;

        public override GH_Exposure Exposure => GH_Exposure.tertiary | GH_Exposure.obscure;

        #region UI methods
        protected override void AppendAdditionalComponentMenuItems(ToolStripDropDown menu)
        {
            var dest = Menu_AppendItem(menu, "目的地(&D)", DestinationClicked, null, true, !string.IsNullOrEmpty(Destination));
            if (string.IsNullOrEmpty(Destination))
            {
                dest.ToolTipText = "指定一个文件目的地";
            }
            else
            {
                dest.ToolTipText = "修改此目的地: " + Destination;
            }
        }

        /// <summary>
        /// Destination button has been clicked. Show the blasted file chooser!
        /// </summary>
        private void DestinationClicked(object sender, EventArgs eventArgs)
        {
            var picker = new Rhino.UI.SaveFileDialog
            {
                DefaultExt = "ghdata",
                FileName = Destination,
                Title = "为数据流挑选一个位置",
                Filter = "Grasshopper数据(*.ghdata)|*.ghdata"
            };

            if (!picker.ShowSaveDialog())
                return; // User cancelled.

            var newDestination = picker.FileName;
            if (string.Equals(Destination, newDestination))
                return; // User chose the same name. No need to update.

            // The undo record is taken before the change, so undo restores the previous
            // destination; ExpireSolution(true) then writes the file to the new location right
            // away.
            RecordUndoEvent("目的地更改");
            Destination = newDestination;
            UpdateMessage();
            ExpireSolution(true);
        }
        #endregion

        /// <summary>
        /// This property contains the destination of the output data.
        /// </summary>
        public string Destination { get; set; }
        
        protected override void SolveInstance(IGH_DataAccess access)
        {
            // Returns without writing anything when no destination is set.
            if (string.IsNullOrWhiteSpace(Destination))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无目的地文本被指定。");
                return;
            }
            var gooChunk = new GH_LooseChunk("Grasshopper Data");
            gooChunk.SetGuid("OriginId", InstanceGuid);
            // Count includes unnamed inputs even though they get no Block, so the reader sees gaps
            // at those indices.
            gooChunk.SetInt32("Count",   Params.Input.Count);

            // First copy over parameter data.
            for (var i = 0; i < Params.Input.Count; i++)
            {
                var source       = Params.Input[i];
                var input        = source.VolatileData;

                // The nickname becomes the output name on the reading side, so an unnamed input is
                // skipped. For example, inputs A, (blank) and C write Count 3 with Blocks 0 and 2,
                // and the reader then shows A, ? and C.
                if (string.IsNullOrEmpty(source.NickName))
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "无名称的参数不能被包含在内。");
                    continue;
                }

                var inputChunk = gooChunk.CreateChunk("Block", i);
                inputChunk.SetString("Name",  source.NickName);
                inputChunk.SetBoolean("Empty", input.IsEmpty);

                // An empty input keeps only its name and flag, with no Data child.
                if (input.IsEmpty) continue;

                GH_Structure<IGH_Goo> typedData;
                access.GetDataTree(i, out typedData);

                // A failed tree write is reported, but the remaining blocks and the file are still
                // written.
                if (!typedData.Write(inputChunk.CreateChunk("Data")))
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, $"写入{source.NickName}数据时出现问题。");
            }

            var binaryData = gooChunk.Serialize_Binary();

            try
            {
                // Any existing file is replaced; a write failure becomes a runtime error.
                File.WriteAllBytes(Destination, binaryData);
            }
            catch (Exception e)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, e.Message);
            }
        }
        #region IGH_VariableParameterComponent Members
        /// <summary>
        /// Only inputs can be inserted or removed from the component's interface.
        /// </summary>
        public bool CanInsertParameter(GH_ParameterSide side, int index) => side == GH_ParameterSide.Input;

        public bool CanRemoveParameter(GH_ParameterSide side, int index) => side == GH_ParameterSide.Input;

        public IGH_Param CreateParameter(GH_ParameterSide side, int index) => new Param_GenericObject
        {
            NickName = string.Empty
        };

        public bool DestroyParameter(GH_ParameterSide side, int index) => true;

        public void VariableParameterMaintenance()
        {
            for (var i = 0; i < Params.Input.Count; i++)
            {
                var param        = Params.Input[i];
                param.Name = "数据输入";
                param.Description = "要包含在文件内的数据";
                // Optional, so an input with no data does not stop the solve; its block is simply
                // marked empty.
                param.Optional   = true;
                param.Access     = GH_ParamAccess.tree;

                // A blank nickname is replaced with the first letter not already used by another
                // input.
                if (string.IsNullOrEmpty(param.NickName))
                    param.NickName = GH_ComponentParamServer.InventUniqueNickname("ABCDEFGHIJKLMNOPQRSTUVWXYZ", Params.Input);
            }
        }
        #endregion

        private void UpdateMessage()
        {
            if (string.IsNullOrEmpty(Destination))
                Message = "无文件";
            else
                Message = Path.GetFileNameWithoutExtension(Destination);
        }

        #region Serialization
        public override bool Write(GH_IWriter writer)
        {
            // The absolute path is always written, so Read has it when the relative form could not
            // be produced.
            writer.SetString(IoDestinationKey, Destination);

            try
            {
                if (!string.IsNullOrWhiteSpace(Destination))
                    writer.SetPath(IoRelativePathKey, Destination, writer.ArchiveLocation);
            }
            catch
            {
                RhinoApp.WriteLine("数据输出目的地不是一个有效文件路径:" + Destination);
            }

            return base.Write(writer);
        }

        public override bool Read(GH_IReader reader)
        {
            if (reader.ItemExists(IoRelativePathKey))
            {
                var parts = reader.GetPath(IoRelativePathKey, reader.ArchiveLocation);
                // When more than one element is returned, the second one is used as the
                // destination.
                Destination = parts.Length == 1 ? parts[0] : parts[1];
            }
            else
            {
                Destination = reader.GetString(IoDestinationKey);
            }
            UpdateMessage();
            return base.Read(reader);
        }
        #endregion
    }
}
