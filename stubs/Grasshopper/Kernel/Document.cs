// Stand-in for the host SDK's document, plug-in info, loading hooks and the shared instances:
// a document holds objects, expires what depends on a change and solves in dependency order.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace Grasshopper.Kernel
{
    public partial class GH_Document
    {
        readonly List<IGH_DocumentObject> _objects = new List<IGH_DocumentObject>();
        readonly List<KeyValuePair<int, GH_ScheduleDelegate>> _scheduled = new List<KeyValuePair<int, GH_ScheduleDelegate>>();

        public delegate void GH_ScheduleDelegate(GH_Document doc);
        public delegate void SolutionStartEventHandler(object sender, GH_SolutionEventArgs e);
        public delegate void SolutionEndEventHandler(object sender, GH_SolutionEventArgs e);
        public event SolutionStartEventHandler SolutionStart;
        public event SolutionEndEventHandler SolutionEnd;
        /// <summary>There is no keyboard to watch here: a solution is never cancelled by Escape.</summary>
        public static bool IsEscapeKeyDown() => false;

        public bool Enabled { get; set; } = true;
        public List<IGH_DocumentObject> Objects => _objects;
        public IList<IGH_ActiveObject> ActiveObjects() => _objects.OfType<IGH_ActiveObject>().ToList();
        internal List<string> UndoNames { get; } = new List<string>();

        public bool AddObject(IGH_DocumentObject obj, bool update)
        {
            if (obj.Attributes == null) obj.CreateAttributes();
            if (obj is GH_DocumentObject d) d.m_document = this;
            _objects.Add(obj);
            (obj as GH_DocumentObject)?.AddedToDocument(this);
            if (update) NewSolution(false);
            return true;
        }

        public void RemoveObject(IGH_DocumentObject obj, bool update)
        {
            if (_objects.Remove(obj)) (obj as GH_DocumentObject)?.RemovedFromDocument(this);
            if (update) NewSolution(false);
        }

        /// <summary>Marks an object and everything downstream of it for the next solution.</summary>
        internal void Expire(IGH_DocumentObject obj)
        {
            if (!(obj is GH_ActiveObject a)) return;
            a.Expired = true;
            foreach (var output in Outputs(obj))
                foreach (var r in output.Recipients)
                    if (!(Owner(r) is GH_ActiveObject d) || !d.Expired) Expire(Owner(r));
        }

        static IEnumerable<IGH_Param> Inputs(IGH_DocumentObject obj) =>
            obj is IGH_Component c ? c.Params.Input : obj is IGH_Param p ? new[] { p } : Enumerable.Empty<IGH_Param>();
        static IEnumerable<IGH_Param> Outputs(IGH_DocumentObject obj) =>
            obj is IGH_Component c ? c.Params.Output : obj is IGH_Param p ? new[] { p } : Enumerable.Empty<IGH_Param>();
        static IGH_DocumentObject Owner(IGH_Param p) => (p as IOwnedParam)?.Owner ?? (IGH_DocumentObject)p;

        public void NewSolution(bool expireAllObjects)
        {
            if (expireAllObjects)
                foreach (var a in _objects.OfType<GH_ActiveObject>()) a.Expired = true;
            if (!Enabled) return;
            GH_FileWatcher.RunPending();
            SolutionStart?.Invoke(this, new GH_SolutionEventArgs(this));
            foreach (var obj in _objects.ToList()) Solve(obj);
            SolutionEnd?.Invoke(this, new GH_SolutionEventArgs(this));
            RunScheduled();
        }

        void Solve(IGH_DocumentObject obj)
        {
            if (!(obj is GH_ActiveObject a) || !a.Expired) return;
            a.Expired = false;
            foreach (var input in Inputs(obj))
                foreach (var s in input.Sources) Solve(Owner(s));
            a.ClearData();
            if (a.Locked) return;
            a.CollectData();
            a.ComputeData();
            var phase = a.RuntimeMessageLevel == GH_RuntimeMessageLevel.Error ? GH_SolutionPhase.Failed : GH_SolutionPhase.Computed;
            a.Phase = phase;
            foreach (var p in Outputs(obj).OfType<GH_ActiveObject>()) p.Phase = phase;
        }

        /// <summary>Asks for a solution after a delay; the stand-in runs callbacks as soon as the current solution ends.</summary>
        public void ScheduleSolution(int delay, GH_ScheduleDelegate callback)
        {
            if (callback != null) _scheduled.Add(new KeyValuePair<int, GH_ScheduleDelegate>(delay, callback));
        }

        void RunScheduled()
        {
            if (_scheduled.Count == 0) return;
            // Callbacks scheduled with a delay of int.MaxValue are cleared here without ever
            // running, and all other callbacks run at once whatever their delay; the host instead
            // waits the given number of milliseconds before it calls back and solves again.
            var due = _scheduled.Where(s => s.Key < int.MaxValue).ToList();
            _scheduled.Clear();
            foreach (var s in due) s.Value(this);
            // The follow-up solution starts inside this call, so it runs before the NewSolution
            // that scheduled it returns; in the host a scheduled solution starts later, once its
            // delay has passed.
            if (_objects.OfType<GH_ActiveObject>().Any(o => o.Expired)) NewSolution(false);
        }
    }

    public partial class GH_SolutionEventArgs : EventArgs
    {
        public GH_SolutionEventArgs(GH_Document document) { Document = document; }
        public GH_Document Document { get; }
    }

    public enum GH_LibraryLicense { unset, free, opensource, commercial, developer, supplied, other }
    public enum GH_LoadingInstruction { Proceed, Abort }

    public abstract partial class GH_AssemblyInfo
    {
        public virtual string Name => string.Empty;
        public virtual string Description => string.Empty;
        public virtual Bitmap Icon => null;
        public virtual string Version => string.Empty;
        public virtual Guid Id => Guid.Empty;
        public virtual string AuthorName => string.Empty;
        public virtual string AuthorContact => string.Empty;
        public virtual GH_LibraryLicense License => GH_LibraryLicense.unset;
    }

    public abstract partial class GH_AssemblyPriority
    {
        public abstract GH_LoadingInstruction PriorityLoad();
    }

    /// <summary>The host's registry of loaded libraries and object classes, filled by the loader.</summary>
    public partial class GH_ComponentServer
    {
        public List<GH_AssemblyInfo> Libraries { get; } = new List<GH_AssemblyInfo>();
        public List<Type> ObjectTypes { get; } = new List<Type>();

        public IGH_DocumentObject EmitObject(string typeName)
        {
            var t = ObjectTypes.FirstOrDefault(x => x.FullName == typeName || x.Name == typeName);
            return t == null ? null : (IGH_DocumentObject)Activator.CreateInstance(t);
        }
    }
}

namespace Grasshopper
{
    public static partial class Instances
    {
        public static Kernel.GH_ComponentServer ComponentServer { get; } = new Kernel.GH_ComponentServer();
    }
}
