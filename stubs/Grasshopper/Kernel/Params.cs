// Stand-in for the host SDK's parameters: data held by a component's inputs and outputs or by a
// floating parameter, collected from sources with casts to the parameter's type.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using GH_IO.Serialization;
using Grasshopper.Kernel.Attributes;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel
{
    /// <summary>The component a parameter belongs to, if any.</summary>
    internal interface IOwnedParam { IGH_Component Owner { get; } }

    public partial interface IGH_Param : IGH_ActiveObject
    {
        GH_ParamAccess Access { get; set; }
        bool Optional { get; set; }
        GH_ParamKind Kind { get; }
        Type Type { get; }
        string TypeName { get; }
        IList<IGH_Param> Sources { get; }
        int SourceCount { get; }
        IList<IGH_Param> Recipients { get; }
        IGH_Structure VolatileData { get; }
        int VolatileDataCount { get; }
        void AddSource(IGH_Param source);
        void RemoveSource(IGH_Param source);
        void RemoveAllSources();
        void AddVolatileData(GH_Path path, int index, object data);
        void AddVolatileDataList(GH_Path path, System.Collections.IEnumerable list);
        void AddVolatileDataTree(IGH_Structure tree);
    }

    public abstract partial class GH_Param<T> : GH_ActiveObject, IGH_Param, IOwnedParam where T : class, IGH_Goo
    {
        IGH_Component IOwnedParam.Owner => m_owner;
        protected GH_Structure<T> m_data = new GH_Structure<T>();
        readonly List<IGH_Param> _sources = new List<IGH_Param>();
        readonly List<IGH_Param> _recipients = new List<IGH_Param>();
        internal IGH_Component m_owner;

        protected GH_Param(IGH_InstanceDescription tag) : base(tag) { }
        protected GH_Param(IGH_InstanceDescription tag, GH_ParamAccess access) : base(tag) { Access = access; }
        protected GH_Param(string name, string nickname, string description, string category, string subcategory, GH_ParamAccess access)
            : base(name, nickname, description, category, subcategory) { Access = access; }

        public GH_ParamAccess Access { get; set; }
        public bool Optional { get; set; }
        public virtual GH_ParamKind Kind => m_owner == null ? GH_ParamKind.floating
            : m_owner.Params.Input.Contains(this) ? GH_ParamKind.input : GH_ParamKind.output;
        public Type Type => typeof(T);
        public virtual string TypeName => typeof(T).Name;
        public IList<IGH_Param> Sources => _sources;
        public int SourceCount => _sources.Count;
        public IList<IGH_Param> Recipients => _recipients;
        public GH_Structure<T> VolatileData => m_data;
        IGH_Structure IGH_Param.VolatileData => m_data;
        public int VolatileDataCount => m_data.DataCount;

        public override void CreateAttributes() => m_attributes = new GH_FloatingParamAttributes(this);
        public override GH_Document OnPingDocument() => m_owner?.OnPingDocument() ?? base.OnPingDocument();
        public override void ExpireSolution(bool recompute)
        {
            if (m_owner != null) m_owner.ExpireSolution(recompute); else base.ExpireSolution(recompute);
        }

        public void AddSource(IGH_Param source)
        {
            if (_sources.Contains(source)) return;
            _sources.Add(source);
            source.Recipients.Add(this);
            m_owner?.Params.OnParamChanged(this, GH_ObjectEventType.Sources);
        }
        public void RemoveSource(IGH_Param source)
        {
            if (!_sources.Remove(source)) return;
            source.Recipients.Remove(this);
            m_owner?.Params.OnParamChanged(this, GH_ObjectEventType.Sources);
        }
        public void RemoveAllSources()
        {
            foreach (var s in _sources.ToList()) RemoveSource(s);
        }

        public override void ClearData()
        {
            base.ClearData();
            m_data.Clear();
        }

        /// <summary>Wraps a value into this parameter's type; a value that doesn't cast gives false.</summary>
        public bool TryConvert(object data, out T goo)
        {
            goo = null;
            if (data == null) return true;
            if (data is T t) { goo = t; return true; }
            if (typeof(T) == typeof(IGH_Goo) || typeof(T) == typeof(IGH_GeometricGoo))
            {
                goo = data as T ?? GH_Convert.ToGoo(data) as T;
                if (goo == null && typeof(T) == typeof(IGH_GeometricGoo)) goo = GH_Convert.TextToGeometry(data) as T;
                return goo != null;
            }
            if ((goo = PreferredCast(data)) != null) return true;
            var fresh = InstantiateT();
            if (fresh == null || !fresh.CastFrom(data)) return false;
            goo = fresh;
            return true;
        }

        public void AddVolatileData(GH_Path path, int index, object data)
        {
            if (TryConvert(data, out var goo)) m_data.Insert(goo, path, index);
        }
        public void AddVolatileDataList(GH_Path path, System.Collections.IEnumerable list)
        {
            var branch = m_data.EnsurePath(path);
            foreach (var o in list) if (TryConvert(o, out var goo)) branch.Add(goo);
        }
        public void AddVolatileDataTree(IGH_Structure tree)
        {
            foreach (var path in tree.Paths) AddVolatileDataList(path, tree.get_Branch(path));
        }

        /// <summary>Takes data from the sources, or from the persistent data where there are none.</summary>
        public override void CollectData()
        {
            // a component's output holds what its component set
            if (m_owner != null && Kind == GH_ParamKind.output) return;
            m_data.Clear();
            if (_sources.Count == 0) CollectVolatileData_Custom(); else CollectVolatileData_FromSources();
            // Only the Flatten and Graft mappings are applied in this stub, while the host's
            // parameters also reverse and simplify their data when those options are set.
            if (DataMapping == GH_DataMapping.Flatten) m_data.Flatten();
            if (DataMapping == GH_DataMapping.Graft) m_data.Graft(false);
            OnVolatileDataCollected();
        }

        /// <summary>A fresh item of this parameter's type, for casts; null when the type can't be made.</summary>
        protected virtual T InstantiateT() =>
            typeof(T).IsAbstract || typeof(T).GetConstructor(Type.EmptyTypes) == null ? null : (T)Activator.CreateInstance(typeof(T));

        protected virtual void CollectVolatileData_Custom() { }
        protected virtual void OnVolatileDataCollected() { }

        protected virtual void CollectVolatileData_FromSources()
        {
            foreach (var source in _sources)
                foreach (var path in source.VolatileData.Paths)
                {
                    var branch = m_data.EnsurePath(path);
                    foreach (IGH_Goo item in source.VolatileData.get_Branch(path))
                    {
                        if (!TryConvert(item, out var goo))
                        {
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error,
                                $"Data conversion failed from {item.TypeName} to {TypeName}");
                            continue;
                        }
                        branch.Add(goo);
                    }
                }
        }

        /// <summary>A parameter of a component is solved by its component.</summary>
        public override void ComputeData() { }
    }

    public abstract partial class GH_PersistentParam<T> : GH_Param<T> where T : class, IGH_Goo
    {
        readonly GH_Structure<T> _persistent = new GH_Structure<T>();

        protected GH_PersistentParam(IGH_InstanceDescription tag) : base(tag) { }
        protected GH_PersistentParam(IGH_InstanceDescription tag, bool nTagIsParamAttributes) : base(tag) { }
        protected GH_PersistentParam(string name, string nickname, string description, string category, string subcategory)
            : base(name, nickname, description, category, subcategory, GH_ParamAccess.item) { }

        public GH_Structure<T> PersistentData => _persistent;
        public int PersistentDataCount => _persistent.DataCount;

        public void SetPersistentData(params object[] values)
        {
            _persistent.Clear();
            foreach (var v in values)
                if (TryConvert(v, out var goo)) _persistent.Append(goo);
        }
        public void SetPersistentData(IEnumerable<T> values)
        {
            _persistent.Clear();
            _persistent.AppendRange(values);
        }
        public void ClearPersistentData() => _persistent.Clear();

        protected override void CollectVolatileData_Custom()
        {
            foreach (var path in _persistent.Paths) m_data.AppendRange(_persistent.get_Branch(path), path);
        }

        public override bool Write(GH_IWriter writer)
        {
            base.Write(writer);
            if (AngleParameter) writer.SetBoolean("UseDegrees", UseDegrees);
            return _persistent.IsEmpty || _persistent.Write(writer.CreateChunk("PersistentData"));
        }

        public override bool Read(GH_IReader reader)
        {
            base.Read(reader);
            var degrees = false;
            if (reader.TryGetBoolean("UseDegrees", ref degrees)) UseDegrees = degrees;
            var chunk = reader.FindChunk("PersistentData");
            return chunk == null || _persistent.Read(chunk);
        }
    }
}
