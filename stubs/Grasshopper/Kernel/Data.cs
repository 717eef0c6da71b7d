// Stand-in for the host SDK's data trees: paths, typed trees of goo (GH_Structure) and of plain values (DataTree).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using GH_IO.Serialization;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel.Data
{
    /// <summary>A branch address: a list of non-negative integers, written {0;1}.</summary>
    public partial class GH_Path : IComparable<GH_Path>, IEquatable<GH_Path>
    {
        readonly int[] _indices;
        public GH_Path() : this(0) { }
        public GH_Path(params int[] indices) { _indices = (int[])indices.Clone(); }
        public GH_Path(GH_Path other) : this(other._indices) { }

        public int[] Indices => (int[])_indices.Clone();
        public int Length => _indices.Length;
        public int this[int i] => _indices[i];

        public GH_Path PrependElement(int index) => new GH_Path(new[] { index }.Concat(_indices).ToArray());
        public GH_Path AppendElement(int index) => new GH_Path(_indices.Concat(new[] { index }).ToArray());
        public GH_Path CullElement() => _indices.Length > 1 ? new GH_Path(_indices.Take(_indices.Length - 1).ToArray()) : new GH_Path(this);

        public static bool TryParse(string text, out GH_Path path)
        {
            path = null;
            var parts = text.Trim().Trim('{', '}').Split(';');
            var ix = new int[parts.Length];
            for (int i = 0; i < parts.Length; i++)
                if (!int.TryParse(parts[i].Trim(), out ix[i])) return false;
            path = new GH_Path(ix);
            return true;
        }

        public override string ToString() => "{" + string.Join(";", _indices) + "}";
        public bool Equals(GH_Path other) => other != null && _indices.SequenceEqual(other._indices);
        public override bool Equals(object obj) => Equals(obj as GH_Path);
        public override int GetHashCode() => _indices.Aggregate(17, (h, i) => h * 31 + i);
        public int CompareTo(GH_Path other)
        {
            for (int i = 0; i < Math.Min(Length, other.Length); i++)
                if (_indices[i] != other._indices[i]) return _indices[i].CompareTo(other._indices[i]);
            return Length.CompareTo(other.Length);
        }
        public static bool operator ==(GH_Path a, GH_Path b) => ReferenceEquals(a, b) || (!(a is null) && a.Equals(b));
        public static bool operator !=(GH_Path a, GH_Path b) => !(a == b);
    }

    /// <summary>What every tree offers without its item type.</summary>
    public partial interface IGH_Structure
    {
        bool IsEmpty { get; }
        int PathCount { get; }
        int DataCount { get; }
        IList<GH_Path> Paths { get; }
        IList get_Branch(GH_Path path);
        IList get_Branch(int index);
        IEnumerable<IGH_Goo> AllData(bool skipNulls);
        void Clear();
    }

    /// <summary>A tree of goo items: sorted branches keyed by path.</summary>
    public partial class GH_Structure<T> : IGH_Structure, IEnumerable<T> where T : IGH_Goo
    {
        readonly SortedDictionary<GH_Path, List<T>> _data = new SortedDictionary<GH_Path, List<T>>();

        public GH_Structure() { }
        public GH_Structure(GH_Structure<T> other, bool shallowCopy)
        {
            foreach (var kv in other._data)
                _data[new GH_Path(kv.Key)] = kv.Value.Select(x => shallowCopy || x == null ? x : (T)x.Duplicate()).ToList();
        }

        public bool IsEmpty => DataCount == 0;
        public int PathCount => _data.Count;
        public int DataCount => _data.Values.Sum(b => b.Count);
        public IList<GH_Path> Paths => _data.Keys.ToList();
        public IList<List<T>> Branches => _data.Values.ToList();
        public List<T> this[GH_Path path] => _data[path];
        public List<T> get_Branch(GH_Path path) => _data.TryGetValue(path, out var b) ? b : null;
        public List<T> get_Branch(int index) => _data.Values.ElementAt(index);
        IList IGH_Structure.get_Branch(GH_Path path) => get_Branch(path);
        IList IGH_Structure.get_Branch(int index) => get_Branch(index);
        public T get_DataItem(GH_Path path, int index) => _data[path][index];
        public T get_FirstItem(bool skipNulls) => AllData(skipNulls).FirstOrDefault();
        public bool PathExists(GH_Path path) => _data.ContainsKey(path);
        public GH_Path get_Path(int index) => _data.Keys.ElementAt(index);

        public List<T> EnsurePath(GH_Path path)
        {
            if (!_data.TryGetValue(path, out var b)) _data[new GH_Path(path)] = b = new List<T>();
            return b;
        }
        public List<T> EnsurePath(params int[] path) => EnsurePath(new GH_Path(path));
        public void Append(T item) => Append(item, new GH_Path(0));
        public void Append(T item, GH_Path path) => EnsurePath(path).Add(item);
        public void AppendRange(IEnumerable<T> items) => AppendRange(items, new GH_Path(0));
        public void AppendRange(IEnumerable<T> items, GH_Path path) => EnsurePath(path).AddRange(items);
        public void Insert(T item, GH_Path path, int index)
        {
            var b = EnsurePath(path);
            while (b.Count < index) b.Add(default(T));
            if (index < b.Count) b[index] = item; else b.Add(item);
        }
        public void Clear() => _data.Clear();
        public void MergeStructure(GH_Structure<T> other)
        {
            foreach (var kv in other._data) AppendRange(kv.Value, kv.Key);
        }

        public IEnumerable<T> AllData(bool skipNulls) => _data.Values.SelectMany(b => b).Where(x => !skipNulls || x != null);
        IEnumerable<IGH_Goo> IGH_Structure.AllData(bool skipNulls) => AllData(skipNulls).Cast<IGH_Goo>();
        public List<T> FlattenData() => AllData(false).ToList();
        public IEnumerator<T> GetEnumerator() => AllData(false).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        public GH_Structure<T> Duplicate() => new GH_Structure<T>(this, false);
        public GH_Structure<T> ShallowDuplicate() => new GH_Structure<T>(this, true);

        public void Flatten() => Flatten(new GH_Path(0));
        public void Flatten(GH_Path path)
        {
            var all = FlattenData();
            _data.Clear();
            AppendRange(all, path ?? new GH_Path(0));
        }

        public void Graft(bool ignoreEmptyBranches)
        {
            var old = _data.ToList();
            _data.Clear();
            foreach (var kv in old)
            {
                if (kv.Value.Count == 0 && !ignoreEmptyBranches) EnsurePath(kv.Key);
                for (int i = 0; i < kv.Value.Count; i++) Append(kv.Value[i], kv.Key.AppendElement(i));
            }
        }

        /// <summary>Writes each path and its items; an item is stored with its type so that Read can rebuild it.</summary>
        public bool Write(GH_IWriter writer)
        {
            var ok = true;
            writer.SetInt32("PathCount", PathCount);
            int p = 0;
            foreach (var kv in _data)
            {
                var branch = writer.CreateChunk("Path", p++);
                branch.SetString("Path", kv.Key.ToString());
                branch.SetInt32("Count", kv.Value.Count);
                for (int i = 0; i < kv.Value.Count; i++)
                {
                    if (kv.Value[i] == null) continue;
                    var item = branch.CreateChunk("Item", i);
                    item.SetString("Type", kv.Value[i].GetType().AssemblyQualifiedName);
                    ok &= kv.Value[i].Write(item);
                }
            }
            return ok;
        }

        public bool Read(GH_IReader reader)
        {
            Clear();
            if (!reader.ItemExists("PathCount")) return false;
            for (int p = 0, n = reader.GetInt32("PathCount"); p < n; p++)
            {
                var branch = reader.FindChunk("Path", p);
                if (branch == null || !GH_Path.TryParse(branch.GetString("Path"), out var path)) return false;
                var list = EnsurePath(path);
                for (int i = 0, count = branch.GetInt32("Count"); i < count; i++)
                {
                    var item = branch.FindChunk("Item", i);
                    if (item == null) { list.Add(default(T)); continue; }
                    var type = Type.GetType(item.GetString("Type"));
                    if (type == null || !(Activator.CreateInstance(type) is T goo) || !goo.Read(item)) return false;
                    list.Add(goo);
                }
            }
            return true;
        }

        public override string ToString() => $"Tree ({PathCount} branches, {DataCount} items)";
    }
}

namespace Grasshopper
{
    using Grasshopper.Kernel.Data;

    /// <summary>A tree of plain values, as scripts and components build them.</summary>
    public partial class DataTree<T> : IEnumerable<T>, Grasshopper.Kernel.IGH_DataTree
    {
        IList Grasshopper.Kernel.IGH_DataTree.Branch(GH_Path path) => Branch(path);
        readonly SortedDictionary<GH_Path, List<T>> _data = new SortedDictionary<GH_Path, List<T>>();

        public int BranchCount => _data.Count;
        public int DataCount => _data.Values.Sum(b => b.Count);
        public IList<GH_Path> Paths => _data.Keys.ToList();
        public IList<List<T>> Branches => _data.Values.ToList();
        public List<T> Branch(GH_Path path) => _data.TryGetValue(path, out var b) ? b : null;
        public List<T> Branch(params int[] path) => Branch(new GH_Path(path));
        public GH_Path Path(int index) => _data.Keys.ElementAt(index);
        public bool PathExists(GH_Path path) => _data.ContainsKey(path);

        public List<T> EnsurePath(GH_Path path)
        {
            if (!_data.TryGetValue(path, out var b)) _data[new GH_Path(path)] = b = new List<T>();
            return b;
        }
        public List<T> EnsurePath(params int[] path) => EnsurePath(new GH_Path(path));
        public void Add(T item) => Add(item, new GH_Path(0));
        public void Add(T item, GH_Path path) => EnsurePath(path).Add(item);
        public void AddRange(IEnumerable<T> items) => AddRange(items, new GH_Path(0));
        public void AddRange(IEnumerable<T> items, GH_Path path) => EnsurePath(path).AddRange(items);
        public void Insert(T item, GH_Path path, int index)
        {
            var b = EnsurePath(path);
            while (b.Count < index) b.Add(default(T));
            if (index < b.Count) b[index] = item; else b.Add(item);
        }
        public void Clear() => _data.Clear();
        public List<T> AllData() => _data.Values.SelectMany(b => b).ToList();
        public IEnumerator<T> GetEnumerator() => AllData().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
