// Stand-in for the host SDK's data access: the iteration over matched input branches and items
// (longest list), with the casts into what SolveInstance asks for and the outputs it sets.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel
{
    public partial interface IGH_DataAccess
    {
        int Iteration { get; }
        bool GetData<T>(int index, ref T destination);
        bool GetData<T>(string name, ref T destination);
        bool GetDataList<T>(int index, List<T> list);
        bool GetDataList<T>(string name, List<T> list);
        bool GetDataTree<T>(int index, out GH_Structure<T> tree) where T : IGH_Goo;
        bool GetDataTree<T>(string name, out GH_Structure<T> tree) where T : IGH_Goo;
        bool SetData(int index, object data);
        bool SetData(string name, object data);
        bool SetDataList(int index, IEnumerable data);
        bool SetDataList(string name, IEnumerable data);
        bool SetDataTree(int index, IGH_Structure tree);
        bool SetDataTree(int index, IGH_DataTree tree);
        GH_Path ParameterTargetPath(int index);
        int ParameterTargetIndex(int index);
        void DisableGapLogic();
        void DisableGapLogic(int index);
        void AbortComponentSolution();
    }

    /// <summary>Marks a plain-value tree (DataTree) so that outputs can take it.</summary>
    public partial interface IGH_DataTree
    {
        IList<GH_Path> Paths { get; }
        IList Branch(GH_Path path);
    }

    internal sealed class GH_DataAccess : IGH_DataAccess
    {
        readonly GH_Component _owner;
        int _branch, _item, _itemCount;
        bool _abort;
        bool[] _set, _gapless;

        public GH_DataAccess(GH_Component owner) { _owner = owner; }

        public int Iteration { get; private set; }

        IList<IGH_Param> Inputs => _owner.Params.Input;
        IList<IGH_Param> Outputs => _owner.Params.Output;

        internal void Run(Action<IGH_DataAccess> solve)
        {
            var matched = Inputs.Where(p => p.Access != GH_ParamAccess.tree).ToList();
            int branches = Math.Max(1, matched.Select(p => p.VolatileData.PathCount).DefaultIfEmpty(0).Max());
            for (_branch = 0; _branch < branches && !_abort; _branch++)
            {
                _itemCount = Math.Max(1, matched.Where(p => p.Access == GH_ParamAccess.item)
                    .Select(p => Branch(p)?.Count ?? 0).DefaultIfEmpty(0).Max());
                for (_item = 0; _item < _itemCount && !_abort; _item++)
                {
                    _set = new bool[Outputs.Count];
                    _gapless = new bool[Outputs.Count];
                    solve(this);
                    for (int i = 0; i < Outputs.Count; i++)
                        if (!_set[i] && !_gapless[i]) FillGap(i);
                    Iteration++;
                }
            }
        }

        IList Branch(IGH_Param p)
        {
            var tree = p.VolatileData;
            return tree.PathCount == 0 ? null : tree.get_Branch(Math.Min(_branch, tree.PathCount - 1));
        }

        void FillGap(int index)
        {
            var tree = Outputs[index].VolatileData;
            var path = ParameterTargetPath(index);
            if (Outputs[index].Access == GH_ParamAccess.item) Outputs[index].AddVolatileData(path, tree.get_Branch(path)?.Count ?? 0, null);
            else Outputs[index].AddVolatileDataList(path, new object[0]);
        }

        int Input(string name) => Inputs.ToList().FindIndex(p => p.Name == name || p.NickName == name);
        int Output(string name) => Outputs.ToList().FindIndex(p => p.Name == name || p.NickName == name);

        /// <summary>Casts one goo into T: the goo itself, its own cast, or T's cast from it.</summary>
        internal bool Convert<T>(IGH_Param param, IGH_Goo goo, out T result)
        {
            result = default(T);
            if (goo == null) return false;
            // geometry is handed out as a copy, so that a component may edit what it gets
            if (goo is IGH_GeometricGoo geometry) goo = geometry.DuplicateGeometry();
            if (goo is T t) { result = t; return true; }
            if (goo.CastTo(out result)) return true;
            if (typeof(IGH_Goo).IsAssignableFrom(typeof(T)) && !typeof(T).IsAbstract && typeof(T).GetConstructor(Type.EmptyTypes) != null)
            {
                var fresh = (IGH_Goo)Activator.CreateInstance(typeof(T));
                if (fresh.CastFrom(goo)) { result = (T)fresh; return true; }
            }
            _owner.AddRuntimeMessage(GH_RuntimeMessageLevel.Error,
                $"Invalid cast: {goo.TypeName} » {typeof(T).Name} ({param.NickName})");
            return false;
        }

        public bool GetData<T>(int index, ref T destination)
        {
            var branch = Branch(Inputs[index]);
            if (branch == null || branch.Count == 0) return false;
            if (!Convert(Inputs[index], branch[Math.Min(_item, branch.Count - 1)] as IGH_Goo, out T value)) return false;
            destination = value;
            return true;
        }
        public bool GetData<T>(string name, ref T destination) => GetData(Input(name), ref destination);

        public bool GetDataList<T>(int index, List<T> list)
        {
            var branch = Branch(Inputs[index]);
            if (branch == null || branch.Count == 0) return false;
            foreach (IGH_Goo goo in branch)
                if (goo == null) list.Add(default(T));
                else if (Convert(Inputs[index], goo, out T value)) list.Add(value);
            return true;
        }
        public bool GetDataList<T>(string name, List<T> list) => GetDataList(Input(name), list);

        public bool GetDataTree<T>(int index, out GH_Structure<T> tree) where T : IGH_Goo
        {
            var source = Inputs[index].VolatileData;
            tree = source as GH_Structure<T>;
            if (tree != null) return true;
            tree = new GH_Structure<T>();
            foreach (var path in source.Paths)
            {
                var branch = tree.EnsurePath(path);
                foreach (IGH_Goo goo in source.get_Branch(path))
                    if (goo == null) branch.Add(default(T));
                    else if (Convert(Inputs[index], goo, out T value)) branch.Add(value);
            }
            return true;
        }
        public bool GetDataTree<T>(string name, out GH_Structure<T> tree) where T : IGH_Goo => GetDataTree(Input(name), out tree);

        public GH_Path ParameterTargetPath(int index)
        {
            var lead = Inputs.Where(p => p.Access != GH_ParamAccess.tree && p.VolatileData.PathCount > 0)
                .OrderByDescending(p => p.VolatileData.PathCount).FirstOrDefault();
            var path = lead == null ? new GH_Path(0) : lead.VolatileData.Paths[Math.Min(_branch, lead.VolatileData.PathCount - 1)];
            // A list output of a component that runs several times on one branch gets a branch per run.
            return Outputs[index].Access != GH_ParamAccess.item && _itemCount > 1 ? path.AppendElement(_item) : path;
        }

        /// <summary>The next index of the target branch; an item output set again in the same iteration keeps its one item.</summary>
        public int ParameterTargetIndex(int index) => (Outputs[index].VolatileData.get_Branch(ParameterTargetPath(index))?.Count ?? 0)
            - (_set[index] && Outputs[index].Access == GH_ParamAccess.item ? 1 : 0);

        public bool SetData(int index, object data)
        {
            if (index < 0 || index >= Outputs.Count) return false;
            var path = ParameterTargetPath(index);
            Outputs[index].AddVolatileData(path, ParameterTargetIndex(index), data);
            _set[index] = true;
            return true;
        }
        public bool SetData(string name, object data) => SetData(Output(name), data);

        public bool SetDataList(int index, IEnumerable data)
        {
            if (index < 0 || index >= Outputs.Count) return false;
            _set[index] = true;
            Outputs[index].AddVolatileDataList(ParameterTargetPath(index), data ?? new object[0]);
            return true;
        }
        public bool SetDataList(string name, IEnumerable data) => SetDataList(Output(name), data);

        public bool SetDataTree(int index, IGH_Structure tree)
        {
            _set[index] = true;
            Outputs[index].AddVolatileDataTree(tree);
            return true;
        }
        public bool SetDataTree(int index, IGH_DataTree tree)
        {
            _set[index] = true;
            foreach (var path in tree.Paths) Outputs[index].AddVolatileDataList(path, tree.Branch(path));
            return true;
        }

        public void DisableGapLogic() { for (int i = 0; i < _gapless.Length; i++) _gapless[i] = true; }
        public void DisableGapLogic(int index) => _gapless[index] = true;
        public void AbortComponentSolution() => _abort = true;
    }
}
