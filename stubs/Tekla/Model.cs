// Stand-in for the structural CAD program's API: the in-memory model (store, selector, work plane) and the model-object base.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Tekla.Structures.Geometry3d;

namespace Tekla.Structures.Model
{
    public partial class Model
    {
        // One model per process: stored copies by id, user properties and phases by id.
        internal static readonly object Sync = new object();
        internal static readonly Dictionary<int, ModelObject> Objects = new Dictionary<int, ModelObject>();
        internal static readonly Dictionary<int, Dictionary<string, object>> Udas = new Dictionary<int, Dictionary<string, object>>();
        internal static readonly Dictionary<int, int> Phases = new Dictionary<int, int>();
        internal static int LastId;
        internal static TransformationPlane CurrentPlane = new TransformationPlane();
        internal static readonly string Path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "StandInModel");

        // The model is open unless the environment says it is absent (STANDIN_MODEL=absent).
        public bool GetConnectionStatus() => Environment.GetEnvironmentVariable("STANDIN_MODEL") != "absent";
        /// <summary>
        /// Always true and does nothing here, because Insert, Modify and Delete already write
        /// straight to the store; in Tekla Structures this call commits pending changes to the
        /// running model.
        /// </summary>
        public bool CommitChanges() => true;
        public ModelInfo GetInfo() => new ModelInfo { ModelName = "StandInModel", ModelPath = Path };
        public ModelObjectSelector GetModelObjectSelector() => new ModelObjectSelector();
        public WorkPlaneHandler GetWorkPlaneHandler() => new WorkPlaneHandler();
        public Identifier GetIdentifierByGUID(string guid)
        {
            Guid.TryParse(guid, out var g);
            lock (Sync)
            {
                var o = Objects.Values.FirstOrDefault(m => m.Identifier.GUID == g);
                return o != null ? new Identifier(o.Identifier.ID) { GUID = g } : new Identifier(g);
            }
        }
        public string GetGUIDByIdentifier(Identifier id)
        {
            lock (Sync) return Objects.TryGetValue(id.ID, out var o) ? o.Identifier.GUID.ToString() : "";
        }

        // A fresh copy of the stored object, or null.
        internal static ModelObject Load(int id)
        {
            lock (Sync) return Objects.TryGetValue(id, out var o) ? o.Copy() : null;
        }
        internal static ModelObjectEnumerator Enumerate(Func<ModelObject, bool> filter)
        {
            lock (Sync) return new ModelObjectEnumerator(Objects.Values.Where(filter).Select(o => o.Copy()).ToList());
        }
    }

    public partial class ModelInfo
    {
        public string ModelName { get; set; }
        public string ModelPath { get; set; }
    }

    public partial class ModelObjectSelector
    {
        public ModelObjectEnumerator GetAllObjects() => Model.Enumerate(o => true);
        public ModelObjectEnumerator GetAllObjectsWithType(ModelObject.ModelObjectEnum type) =>
            Model.Enumerate(o => type == ModelObject.ModelObjectEnum.ALL_OBJECTS || (type == ModelObject.ModelObjectEnum.BREP && o is Brep));
        // No selection filters exist in the stand-in, so a named filter selects nothing.
        public ModelObjectEnumerator GetObjectsByFilterName(string filterName) => Model.Enumerate(o => false);
        public ModelObjectEnumerator GetFilteredObjectsWithType(ModelObject.ModelObjectEnum type, string filterName) => Model.Enumerate(o => false);
    }

    public partial class TransformationPlane
    {
        internal CoordinateSystem System = new CoordinateSystem();
        public TransformationPlane() { }
        public TransformationPlane(Point origin, Vector axisX, Vector axisY) { System = new CoordinateSystem(origin, axisX, axisY); }
        public Matrix TransformationMatrixToGlobal => MatrixFactory.ToGlobal(System);
    }

    public partial class WorkPlaneHandler
    {
        /// <summary>
        /// The plane is only stored and returned, and no object coordinates are transformed by it
        /// here, unlike Tekla Structures, where points are given and returned in the current work
        /// plane.
        /// </summary>
        public TransformationPlane GetCurrentTransformationPlane() { lock (Model.Sync) return Model.CurrentPlane; }
        public bool SetCurrentTransformationPlane(TransformationPlane plane) { lock (Model.Sync) Model.CurrentPlane = plane; return true; }
    }

    public partial class ModelObjectEnumerator : IEnumerator, IEnumerable
    {
        readonly IList<ModelObject> _items;
        int _i = -1;
        internal ModelObjectEnumerator(IList<ModelObject> items) { _items = items; }
        public ModelObject Current => _i >= 0 && _i < _items.Count ? _items[_i] : null;
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++_i < _items.Count;
        public void Reset() => _i = -1;
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public partial class Phase
    {
        public int PhaseNumber { get; set; }
        internal readonly Dictionary<string, object> Properties = new Dictionary<string, object>();
        public Phase() { }
        public Phase(int number) { PhaseNumber = number; }
        public bool SetUserProperty(string name, int value) { Properties[name] = value; return true; }
        public bool SetUserProperty(string name, double value) { Properties[name] = value; return true; }
        public bool SetUserProperty(string name, string value) { Properties[name] = value; return true; }
    }

    public partial class ProjectInfo
    {
        internal readonly Dictionary<string, object> Properties = new Dictionary<string, object>();
        public bool SetUserProperty(string name, int value) { Properties[name] = value; return true; }
        public bool SetUserProperty(string name, double value) { Properties[name] = value; return true; }
        public bool SetUserProperty(string name, string value) { Properties[name] = value; return true; }
    }

    public partial class ChangeData
    {
        public enum ChangeTypeEnum { OBJECT_INSERT }
        public ChangeTypeEnum Type { get; set; }
        public ModelObject Object { get; set; }
    }

    public abstract partial class ModelObject
    {
        public enum ModelObjectEnum { ALL_OBJECTS, BREP }

        public Identifier Identifier { get; set; } = new Identifier();

        bool InStore => Identifier.IsValid() && Model.Objects.ContainsKey(Identifier.ID);
        internal ModelObject Copy() => (ModelObject)MemberwiseClone();
        // The object this one hangs on (cuts, fittings, reinforcement, surface treatments), if any.
        internal virtual ModelObject FatherObject => null;

        public virtual bool Insert()
        {
            lock (Model.Sync)
            {
                if (InStore) return false;
                Identifier = new Identifier(++Model.LastId) { GUID = Guid.NewGuid() };
                Model.Objects[Identifier.ID] = Copy();
            }
            OnInserted();
            return true;
        }
        internal virtual void OnInserted() { }

        public virtual bool Modify()
        {
            lock (Model.Sync)
            {
                if (!InStore) return false;
                Model.Objects[Identifier.ID] = Copy();
                return true;
            }
        }

        public virtual bool Select()
        {
            lock (Model.Sync)
            {
                if (!Identifier.IsValid() || !Model.Objects.TryGetValue(Identifier.ID, out var stored) || !GetType().IsInstanceOfType(stored)) return false;
                for (var t = GetType(); t != typeof(object); t = t.BaseType)
                    foreach (var f in t.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                        f.SetValue(this, f.GetValue(stored));
                return true;
            }
        }

        public virtual bool Delete()
        {
            List<ModelObject> children;
            lock (Model.Sync)
            {
                if (!InStore) return false;
                Model.Objects.Remove(Identifier.ID);
                Model.Udas.Remove(Identifier.ID);
                Model.Phases.Remove(Identifier.ID);
                children = Model.Objects.Values.Where(o => o.FatherObject != null && o.FatherObject.Identifier.ID == Identifier.ID).ToList();
            }
            OnDeleted();
            foreach (var c in children) c.Delete();
            return true;
        }
        internal virtual void OnDeleted() { }

        public ModelObjectEnumerator GetChildren() =>
            Model.Enumerate(o => o.FatherObject != null && Identifier.IsValid() && o.FatherObject.Identifier.ID == Identifier.ID);

        public virtual CoordinateSystem GetCoordinateSystem() => new CoordinateSystem();

        public bool GetPhase(out Phase phase)
        {
            lock (Model.Sync)
            {
                bool found = Model.Phases.TryGetValue(Identifier.ID, out int n);
                phase = new Phase(found ? n : 0);
                return found;
            }
        }
        public bool SetPhase(Phase phase)
        {
            lock (Model.Sync) { if (!InStore) return false; Model.Phases[Identifier.ID] = phase.PhaseNumber; return true; }
        }

        // User-defined attributes live in the store under the object's id.
        bool SetUda(string name, object value)
        {
            lock (Model.Sync)
            {
                if (!InStore) return false;
                if (!Model.Udas.TryGetValue(Identifier.ID, out var d)) Model.Udas[Identifier.ID] = d = new Dictionary<string, object>();
                d[name] = value;
                return true;
            }
        }
        bool GetUda<T>(string name, ref T value)
        {
            lock (Model.Sync)
            {
                if (!Model.Udas.TryGetValue(Identifier.ID, out var d) || !d.TryGetValue(name, out var v) || !(v is T t)) return false;
                value = t;
                return true;
            }
        }
        public bool SetUserProperty(string name, int value) => SetUda(name, value);
        public bool SetUserProperty(string name, double value) => SetUda(name, value);
        public bool SetUserProperty(string name, string value) => SetUda(name, value);
        public bool GetUserProperty(string name, ref int value) => GetUda(name, ref value);
        public bool GetUserProperty(string name, ref double value) => GetUda(name, ref value);
        public bool GetUserProperty(string name, ref string value) => GetUda(name, ref value);
        public bool GetAllUserProperties(ref Hashtable values)
        {
            lock (Model.Sync)
            {
                if (!Model.Udas.TryGetValue(Identifier.ID, out var d)) return InStore;
                foreach (var kv in d) values[kv.Key] = kv.Value;
                return true;
            }
        }
        public bool SetUserProperties(List<string> stringNames, List<string> stringValues, List<string> doubleNames, List<double> doubleValues, List<string> intNames, List<int> intValues)
        {
            bool ok = true;
            for (int i = 0; i < stringNames.Count; i++) ok &= SetUda(stringNames[i], stringValues[i]);
            for (int i = 0; i < doubleNames.Count; i++) ok &= SetUda(doubleNames[i], doubleValues[i]);
            for (int i = 0; i < intNames.Count; i++) ok &= SetUda(intNames[i], intValues[i]);
            return ok;
        }

        // Report properties: a few computed from the object, then its user properties.
        internal virtual object ReportProperty(string name)
        {
            switch (name)
            {
                case "ID": return Identifier.ID;
                case "GUID": return Identifier.GUID.ToString();
                case "PHASE": return GetPhase(out var p) ? (object)p.PhaseNumber : null;
            }
            lock (Model.Sync) return Model.Udas.TryGetValue(Identifier.ID, out var d) && d.TryGetValue(name, out var v) ? v : null;
        }
        bool Report<T>(string name, ref T value)
        {
            if (!InStore) return false;
            var v = ReportProperty(name);
            if (v is T t) { value = t; return true; }
            if (v is int i && typeof(T) == typeof(double)) { value = (T)(object)(double)i; return true; }
            return false;
        }
        public bool GetReportProperty(string name, ref double value) => Report(name, ref value);
        public bool GetReportProperty(string name, ref int value) => Report(name, ref value);
        public bool GetReportProperty(string name, ref string value) => Report(name, ref value);
    }
}
