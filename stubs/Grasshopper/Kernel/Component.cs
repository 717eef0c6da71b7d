// Stand-in for the host SDK's component: registered inputs and outputs, the solve loop over
// matched data, menus and previews.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using GH_IO.Serialization;
using Grasshopper.Kernel.Attributes;
using Grasshopper.Kernel.Parameters;
using Rhino.Geometry;

namespace Grasshopper.Kernel
{
    public partial interface IGH_Component : IGH_ActiveObject
    {
        GH_ComponentParamServer Params { get; }
        string Message { get; set; }
    }

    public partial interface IGH_VariableParameterComponent
    {
        bool CanInsertParameter(GH_ParameterSide side, int index);
        bool CanRemoveParameter(GH_ParameterSide side, int index);
        IGH_Param CreateParameter(GH_ParameterSide side, int index);
        bool DestroyParameter(GH_ParameterSide side, int index);
        void VariableParameterMaintenance();
    }

    public partial class GH_ComponentParamServer
    {
        readonly IGH_Component _owner;
        public GH_ComponentParamServer(IGH_Component owner) { _owner = owner; }

        public List<IGH_Param> Input { get; } = new List<IGH_Param>();
        public List<IGH_Param> Output { get; } = new List<IGH_Param>();

        public bool RegisterInputParam(IGH_Param param) => RegisterInputParam(param, Input.Count);
        public bool RegisterInputParam(IGH_Param param, int index) { Own(param); Input.Insert(index, param); return true; }
        public bool RegisterOutputParam(IGH_Param param) => RegisterOutputParam(param, Output.Count);
        public bool RegisterOutputParam(IGH_Param param, int index) { Own(param); Output.Insert(index, param); return true; }
        public bool UnregisterInputParameter(IGH_Param param) => UnregisterInputParameter(param, true);
        public bool UnregisterInputParameter(IGH_Param param, bool isolate)
        {
            if (isolate) param.RemoveAllSources();
            return Input.Remove(param);
        }
        public bool UnregisterOutputParameter(IGH_Param param) => UnregisterOutputParameter(param, true);
        public bool UnregisterOutputParameter(IGH_Param param, bool isolate)
        {
            if (isolate) foreach (var r in param.Recipients.ToList()) r.RemoveSource(param);
            return Output.Remove(param);
        }
        public int IndexOfInputParam(string name) => Input.FindIndex(p => p.Name == name);
        public int IndexOfOutputParam(string name) => Output.FindIndex(p => p.Name == name);
        public void OnParametersChanged() { }

        void Own(IGH_Param param)
        {
            var field = param.GetType().GetField("m_owner", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            field?.SetValue(param, _owner);
            if (param.Attributes == null) param.CreateAttributes();
        }

        /// <summary>The first nickname made of one or more of the given characters that no parameter uses yet.</summary>
        public static string InventUniqueNickname(string characters, IEnumerable<IGH_Param> existing)
        {
            var used = new HashSet<string>(existing.Select(p => p.NickName));
            for (int n = 1; ; n++)
                foreach (var c in characters)
                {
                    var name = new string(c, n);
                    if (!used.Contains(name)) return name;
                }
        }
    }

    public abstract partial class GH_Component : GH_ActiveObject, IGH_Component, IGH_PreviewObject
    {
        protected GH_Component(string name, string nickname, string description, string category, string subCategory)
            : base(name, nickname, description, category, subCategory)
        {
            Params = new GH_ComponentParamServer(this);
            RegisterInputParams(new GH_InputParamManager(this));
            RegisterOutputParams(new GH_OutputParamManager(this));
        }

        public GH_ComponentParamServer Params { get; }
        public string Message { get; set; }
        public bool Hidden { get; set; }
        public virtual bool IsPreviewCapable => true;

        protected abstract void RegisterInputParams(GH_InputParamManager pManager);
        protected abstract void RegisterOutputParams(GH_OutputParamManager pManager);
        protected abstract void SolveInstance(IGH_DataAccess DA);
        protected virtual void BeforeSolveInstance() { }
        protected virtual void AfterSolveInstance() { }

        public override void CreateAttributes() => m_attributes = new GH_ComponentAttributes(this);

        protected virtual void AppendAdditionalComponentMenuItems(ToolStripDropDown menu) { }
        /// <summary>
        /// Only the component's own items are added here. The host's menu also carries its standard
        /// object items, such as the preview and enable toggles.
        /// </summary>
        public override bool AppendMenuItems(ToolStripDropDown menu)
        {
            AppendAdditionalMenuItems(menu);
            return true;
        }
        public override void AppendAdditionalMenuItems(ToolStripDropDown menu) => AppendAdditionalComponentMenuItems(menu);


        public override void ClearData()
        {
            base.ClearData();
            foreach (var p in Params.Input.Concat(Params.Output)) p.ClearData();
        }

        public override void CollectData()
        {
            foreach (var p in Params.Input) p.CollectData();
        }

        /// <summary>Runs SolveInstance once per matched set of inputs, unless a required input has no data.</summary>
        public override void ComputeData()
        {
            ClearRuntimeMessages();
            foreach (var p in Params.Output) p.ClearData();
            foreach (var p in Params.Input)
                foreach (var level in new[] { GH_RuntimeMessageLevel.Warning, GH_RuntimeMessageLevel.Error })
                    foreach (var m in p.RuntimeMessages(level)) AddRuntimeMessage(level, m);
            foreach (var p in Params.Input.Where(p => !p.Optional && p.VolatileData.IsEmpty))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, $"Input parameter {p.NickName} failed to collect data");
                return;
            }
            BeforeSolveInstance();
            // As in the host, an exception thrown by a solution becomes an error message of the component.
            try { new GH_DataAccess(this).Run(SolveInstance); }
            catch (Exception e) { AddRuntimeMessage(GH_RuntimeMessageLevel.Error, e.Message); }
            AfterSolveInstance();
        }

        public override bool Write(GH_IWriter writer)
        {
            base.Write(writer);
            writer.SetInt32("InputCount", Params.Input.Count);
            writer.SetInt32("OutputCount", Params.Output.Count);
            for (int i = 0; i < Params.Input.Count; i++) Params.Input[i].Write(writer.CreateChunk("param_input", i));
            for (int i = 0; i < Params.Output.Count; i++) Params.Output[i].Write(writer.CreateChunk("param_output", i));
            WriteValues(writer);
            return true;
        }

        /// <summary>A variable-parameter component gets as many inputs and outputs as were written.</summary>
        public override bool Read(GH_IReader reader)
        {
            base.Read(reader);
            if (this is IGH_VariableParameterComponent v && reader.ItemExists("InputCount"))
            {
                Resize(v, GH_ParameterSide.Input, Params.Input, reader.GetInt32("InputCount"));
                Resize(v, GH_ParameterSide.Output, Params.Output, reader.GetInt32("OutputCount"));
                v.VariableParameterMaintenance();
            }
            for (int i = 0; i < Params.Input.Count; i++) { var c = reader.FindChunk("param_input", i); if (c != null) Params.Input[i].Read(c); }
            for (int i = 0; i < Params.Output.Count; i++) { var c = reader.FindChunk("param_output", i); if (c != null) Params.Output[i].Read(c); }
            ReadValues(reader);
            return true;
        }

        void Resize(IGH_VariableParameterComponent v, GH_ParameterSide side, List<IGH_Param> list, int count)
        {
            while (list.Count > count)
            {
                v.DestroyParameter(side, list.Count - 1);
                if (side == GH_ParameterSide.Input) Params.UnregisterInputParameter(list[list.Count - 1]);
                else Params.UnregisterOutputParameter(list[list.Count - 1]);
            }
            while (list.Count < count)
            {
                var p = v.CreateParameter(side, list.Count);
                if (side == GH_ParameterSide.Input) Params.RegisterInputParam(p); else Params.RegisterOutputParam(p);
            }
        }

        public abstract partial class GH_ParamManager
        {
            protected readonly GH_Component m_owner;
            protected GH_ParamManager(GH_Component owner) { m_owner = owner; }
            protected abstract List<IGH_Param> List { get; }
            protected abstract void Register(IGH_Param param);
            public int ParamCount => List.Count;
            public IGH_Param this[int index] => List[index];
            public IGH_Param Param(int index) => List[index];

            public int AddParameter(IGH_Param param) { Register(param); return List.Count - 1; }
            public int AddParameter(IGH_Param param, string name, string nickname, string description, GH_ParamAccess access)
            {
                param.Name = name; param.NickName = nickname; param.Description = description; param.Access = access;
                return AddParameter(param);
            }
            protected int Add<P>(P param, string name, string nickname, string description, GH_ParamAccess access, object[] defaults)
                where P : IGH_Param
            {
                if (defaults.Length > 0)
                    param.GetType().GetMethod("SetPersistentData", new[] { typeof(object[]) })?.Invoke(param, new object[] { defaults });
                return AddParameter(param, name, nickname, description, access);
            }

            public int AddGenericParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_GenericObject(), name, nickname, description, access, new object[0]);
            public int AddTextParameter(string name, string nickname, string description, GH_ParamAccess access = GH_ParamAccess.item) =>
                Add(new Param_String(), name, nickname, description, access, new object[0]);
            public int AddTextParameter(string name, string nickname, string description, GH_ParamAccess access, string defaultValue) =>
                Add(new Param_String(), name, nickname, description, access, new object[] { defaultValue });
            public int AddNumberParameter(string name, string nickname, string description, GH_ParamAccess access = GH_ParamAccess.item) =>
                Add(new Param_Number(), name, nickname, description, access, new object[0]);
            public int AddNumberParameter(string name, string nickname, string description, GH_ParamAccess access, double defaultValue) =>
                Add(new Param_Number(), name, nickname, description, access, new object[] { defaultValue });
            public int AddIntegerParameter(string name, string nickname, string description, GH_ParamAccess access = GH_ParamAccess.item) =>
                Add(new Param_Integer(), name, nickname, description, access, new object[0]);
            public int AddIntegerParameter(string name, string nickname, string description, GH_ParamAccess access, int defaultValue) =>
                Add(new Param_Integer(), name, nickname, description, access, new object[] { defaultValue });
            public int AddBooleanParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Boolean(), name, nickname, description, access, new object[0]);
            public int AddBooleanParameter(string name, string nickname, string description, GH_ParamAccess access, bool defaultValue) =>
                Add(new Param_Boolean(), name, nickname, description, access, new object[] { defaultValue });
            public int AddPointParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Point(), name, nickname, description, access, new object[0]);
            public int AddPointParameter(string name, string nickname, string description, GH_ParamAccess access, Point3d defaultValue) =>
                Add(new Param_Point(), name, nickname, description, access, new object[] { defaultValue });
            public int AddVectorParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Vector(), name, nickname, description, access, new object[0]);
            public int AddVectorParameter(string name, string nickname, string description, GH_ParamAccess access, Vector3d defaultValue) =>
                Add(new Param_Vector(), name, nickname, description, access, new object[] { defaultValue });
            public int AddLineParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Line(), name, nickname, description, access, new object[0]);
            public int AddPlaneParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Plane(), name, nickname, description, access, new object[0]);
            public int AddPlaneParameter(string name, string nickname, string description, GH_ParamAccess access, Plane defaultValue) =>
                Add(new Param_Plane(), name, nickname, description, access, new object[] { defaultValue });
            public int AddIntervalParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Interval(), name, nickname, description, access, new object[0]);
            public int AddIntervalParameter(string name, string nickname, string description, GH_ParamAccess access, Interval defaultValue) =>
                Add(new Param_Interval(), name, nickname, description, access, new object[] { defaultValue });
            public int AddColourParameter(string name, string nickname, string description, GH_ParamAccess access) =>
                Add(new Param_Colour(), name, nickname, description, access, new object[0]);
            public int AddColourParameter(string name, string nickname, string description, GH_ParamAccess access, Color defaultValue) =>
                Add(new Param_Colour(), name, nickname, description, access, new object[] { defaultValue });

            public void HideParameter(int index) { if (List[index] is IGH_PreviewObject p) p.Hidden = true; }
        }

        public partial class GH_InputParamManager : GH_ParamManager
        {
            public GH_InputParamManager(GH_Component owner) : base(owner) { }
            protected override List<IGH_Param> List => m_owner.Params.Input;
            protected override void Register(IGH_Param param) => m_owner.Params.RegisterInputParam(param);
        }

        public partial class GH_OutputParamManager : GH_ParamManager
        {
            public GH_OutputParamManager(GH_Component owner) : base(owner) { }
            protected override List<IGH_Param> List => m_owner.Params.Output;
            protected override void Register(IGH_Param param) => m_owner.Params.RegisterOutputParam(param);
        }
    }
}
