// Stand-in for the host SDK's archive library (GH_IO): chunks of named, indexed, typed items,
// serialised to bytes and files in a format of this stand-in's own.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;

namespace GH_IO.Serialization
{
    public partial interface GH_IWriter
    {
        string ArchiveLocation { get; }
        GH_IWriter CreateChunk(string name);
        GH_IWriter CreateChunk(string name, int index);
        void SetBoolean(string name, bool value);
        void SetInt32(string name, int value);
        void SetInt32(string name, int index, int value);
        void SetInt64(string name, long value);
        void SetSingle(string name, float value);
        void SetDouble(string name, double value);
        void SetDouble(string name, int index, double value);
        void SetString(string name, string value);
        void SetString(string name, int index, string value);
        void SetGuid(string name, Guid value);
        void SetDate(string name, DateTime value);
        void SetDrawingColor(string name, Color value);
        void SetDrawingBitmap(string name, Bitmap value);
        void SetByteArray(string name, byte[] value);
        void SetPath(string name, string absolutePath, string basePath);
    }

    public partial interface GH_IReader
    {
        string ArchiveLocation { get; }
        int ItemCount { get; }
        int ChunkCount { get; }
        GH_IReader FindChunk(string name);
        GH_IReader FindChunk(string name, int index);
        bool ChunkExists(string name);
        bool ChunkExists(string name, int index);
        bool ItemExists(string name);
        bool ItemExists(string name, int index);
        bool GetBoolean(string name);
        int GetInt32(string name);
        int GetInt32(string name, int index);
        long GetInt64(string name);
        float GetSingle(string name);
        double GetDouble(string name);
        double GetDouble(string name, int index);
        string GetString(string name);
        string GetString(string name, int index);
        Guid GetGuid(string name);
        DateTime GetDate(string name);
        Color GetDrawingColor(string name);
        Bitmap GetDrawingBitmap(string name);
        byte[] GetByteArray(string name);
        string[] GetPath(string name, string basePath);
        bool TryGetBoolean(string name, ref bool value);
        bool TryGetInt32(string name, ref int value);
        bool TryGetDouble(string name, ref double value);
        bool TryGetString(string name, ref string value);
    }

    /// <summary>A named chunk: typed items keyed by name and index, and child chunks.</summary>
    public partial class GH_Chunk : GH_IWriter, GH_IReader
    {
        readonly Dictionary<(string, int), object> _items = new Dictionary<(string, int), object>();
        readonly List<GH_Chunk> _chunks = new List<GH_Chunk>();
        internal GH_Chunk _parent;
        string _location;

        public GH_Chunk(string name) : this(name, -1) { }
        public GH_Chunk(string name, int index) { Name = name; Index = index; }

        public string Name { get; }
        public int Index { get; }
        public int ItemCount => _items.Count;
        /// <summary>The items stored without an index, by name.</summary>
        public IEnumerable<KeyValuePair<string, object>> Items => _items.Where(kv => kv.Key.Item2 == -1).Select(kv => new KeyValuePair<string, object>(kv.Key.Item1, kv.Value));
        public int ChunkCount => _chunks.Count;
        public string ArchiveLocation { get => _location ?? _parent?.ArchiveLocation; set => _location = value; }

        GH_IWriter GH_IWriter.CreateChunk(string name) => CreateChunk(name, -1);
        GH_IWriter GH_IWriter.CreateChunk(string name, int index) => CreateChunk(name, index);
        public GH_Chunk CreateChunk(string name) => CreateChunk(name, -1);
        public GH_Chunk CreateChunk(string name, int index)
        {
            var c = new GH_Chunk(name, index) { _parent = this };
            _chunks.RemoveAll(x => x.Name == name && x.Index == index);
            _chunks.Add(c);
            return c;
        }

        GH_IReader GH_IReader.FindChunk(string name) => FindChunk(name, -1);
        GH_IReader GH_IReader.FindChunk(string name, int index) => FindChunk(name, index);
        public GH_Chunk FindChunk(string name) => FindChunk(name, -1);
        public GH_Chunk FindChunk(string name, int index) =>
            _chunks.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase) && c.Index == index);
        public bool ChunkExists(string name) => FindChunk(name) != null;
        public bool ChunkExists(string name, int index) => FindChunk(name, index) != null;
        public bool ItemExists(string name) => ItemExists(name, -1);
        public bool ItemExists(string name, int index) => _items.ContainsKey((name, index));

        void Set(string name, int index, object value) => _items[(name, index)] = value;
        T Get<T>(string name, int index = -1)
        {
            if (!_items.TryGetValue((name, index), out var v))
                throw new KeyNotFoundException($"Item {name}({index}) not found in chunk {Name}");
            return v == null ? default(T) : (T)v;
        }
        bool TryGet<T>(string name, ref T value)
        {
            if (!_items.TryGetValue((name, -1), out var v) || !(v is T t)) return false;
            value = t;
            return true;
        }

        public void SetBoolean(string name, bool value) => Set(name, -1, value);
        public void SetInt32(string name, int value) => Set(name, -1, value);
        public void SetInt32(string name, int index, int value) => Set(name, index, value);
        public void SetInt64(string name, long value) => Set(name, -1, value);
        public void SetSingle(string name, float value) => Set(name, -1, value);
        public void SetDouble(string name, double value) => Set(name, -1, value);
        public void SetDouble(string name, int index, double value) => Set(name, index, value);
        public void SetString(string name, string value) => Set(name, -1, value);
        public void SetString(string name, int index, string value) => Set(name, index, value);
        public void SetGuid(string name, Guid value) => Set(name, -1, value);
        public void SetDate(string name, DateTime value) => Set(name, -1, value);
        public void SetDrawingColor(string name, Color value) => Set(name, -1, value);
        public void SetDrawingBitmap(string name, Bitmap value)
        {
            using (var ms = new MemoryStream()) { value.Save(ms, System.Drawing.Imaging.ImageFormat.Png); Set(name, -1, new PngBytes { Data = ms.ToArray() }); }
        }
        public void SetByteArray(string name, byte[] value) => Set(name, -1, value);

        /// <summary>Stores the absolute path and, when a base path is known, the path relative to it.</summary>
        public void SetPath(string name, string absolutePath, string basePath)
        {
            var rel = string.Empty;
            if (!string.IsNullOrEmpty(basePath))
            {
                var baseUri = new Uri(Path.GetFullPath(Path.GetDirectoryName(basePath)) + Path.DirectorySeparatorChar);
                rel = Uri.UnescapeDataString(baseUri.MakeRelativeUri(new Uri(Path.GetFullPath(absolutePath))).ToString());
            }
            Set(name, -1, new[] { absolutePath, rel });
        }

        public bool GetBoolean(string name) => Get<bool>(name);
        public int GetInt32(string name) => Get<int>(name);
        public int GetInt32(string name, int index) => Get<int>(name, index);
        public long GetInt64(string name) => Get<long>(name);
        public float GetSingle(string name) => Get<float>(name);
        public double GetDouble(string name) => Get<double>(name);
        public double GetDouble(string name, int index) => Get<double>(name, index);
        public string GetString(string name) => Get<string>(name);
        public string GetString(string name, int index) => Get<string>(name, index);
        public Guid GetGuid(string name) => Get<Guid>(name);
        public DateTime GetDate(string name) => Get<DateTime>(name);
        public Color GetDrawingColor(string name) => Get<Color>(name);
        public Bitmap GetDrawingBitmap(string name) => new Bitmap(new MemoryStream(Get<PngBytes>(name).Data));
        public byte[] GetByteArray(string name) => Get<byte[]>(name);

        /// <summary>The stored absolute path, then the relative one resolved against the base path when both exist.</summary>
        public string[] GetPath(string name, string basePath)
        {
            var p = Get<string[]>(name);
            if (string.IsNullOrEmpty(p[1]) || string.IsNullOrEmpty(basePath)) return new[] { p[0] };
            return new[] { p[0], Path.GetFullPath(Path.Combine(Path.GetDirectoryName(basePath), p[1])) };
        }

        public bool TryGetBoolean(string name, ref bool value) => TryGet(name, ref value);
        public bool TryGetInt32(string name, ref int value) => TryGet(name, ref value);
        public bool TryGetDouble(string name, ref double value) => TryGet(name, ref value);
        public bool TryGetString(string name, ref string value) => TryGet(name, ref value);

        sealed class PngBytes { public byte[] Data; }

        #region binary form
        enum Kind : byte { Null, Bool, Int32, Int64, Single, Double, String, Guid, Date, Color, Png, Bytes, Path }

        internal void WriteTo(BinaryWriter w)
        {
            w.Write(Name); w.Write(Index); w.Write(_items.Count);
            foreach (var kv in _items)
            {
                w.Write(kv.Key.Item1); w.Write(kv.Key.Item2);
                switch (kv.Value)
                {
                    case null: w.Write((byte)Kind.Null); break;
                    case bool b: w.Write((byte)Kind.Bool); w.Write(b); break;
                    case int i: w.Write((byte)Kind.Int32); w.Write(i); break;
                    case long l: w.Write((byte)Kind.Int64); w.Write(l); break;
                    case float f: w.Write((byte)Kind.Single); w.Write(f); break;
                    case double d: w.Write((byte)Kind.Double); w.Write(d); break;
                    case string s: w.Write((byte)Kind.String); w.Write(s); break;
                    case Guid g: w.Write((byte)Kind.Guid); w.Write(g.ToByteArray()); break;
                    case DateTime t: w.Write((byte)Kind.Date); w.Write(t.ToBinary()); break;
                    case Color c: w.Write((byte)Kind.Color); w.Write(c.ToArgb()); break;
                    case PngBytes p: w.Write((byte)Kind.Png); w.Write(p.Data.Length); w.Write(p.Data); break;
                    case byte[] a: w.Write((byte)Kind.Bytes); w.Write(a.Length); w.Write(a); break;
                    case string[] p: w.Write((byte)Kind.Path); w.Write(p[0]); w.Write(p[1]); break;
                    default: throw new NotSupportedException(kv.Value?.GetType().Name ?? "null");
                }
            }
            w.Write(_chunks.Count);
            foreach (var c in _chunks) c.WriteTo(w);
        }

        internal static GH_Chunk ReadFrom(BinaryReader r, GH_Chunk parent)
        {
            var c = new GH_Chunk(r.ReadString(), r.ReadInt32()) { _parent = parent };
            for (int n = r.ReadInt32(); n > 0; n--)
            {
                var key = (r.ReadString(), r.ReadInt32());
                switch ((Kind)r.ReadByte())
                {
                    case Kind.Null: c._items[key] = null; break;
                    case Kind.Bool: c._items[key] = r.ReadBoolean(); break;
                    case Kind.Int32: c._items[key] = r.ReadInt32(); break;
                    case Kind.Int64: c._items[key] = r.ReadInt64(); break;
                    case Kind.Single: c._items[key] = r.ReadSingle(); break;
                    case Kind.Double: c._items[key] = r.ReadDouble(); break;
                    case Kind.String: c._items[key] = r.ReadString(); break;
                    case Kind.Guid: c._items[key] = new Guid(r.ReadBytes(16)); break;
                    case Kind.Date: c._items[key] = DateTime.FromBinary(r.ReadInt64()); break;
                    case Kind.Color: c._items[key] = Color.FromArgb(r.ReadInt32()); break;
                    case Kind.Png: c._items[key] = new PngBytes { Data = r.ReadBytes(r.ReadInt32()) }; break;
                    case Kind.Bytes: c._items[key] = r.ReadBytes(r.ReadInt32()); break;
                    case Kind.Path: c._items[key] = new[] { r.ReadString(), r.ReadString() }; break;
                    default: throw new InvalidDataException("Unknown item kind");
                }
            }
            for (int n = r.ReadInt32(); n > 0; n--) c._chunks.Add(ReadFrom(r, c));
            return c;
        }

        protected void CopyFrom(GH_Chunk other)
        {
            _items.Clear(); _chunks.Clear();
            foreach (var kv in other._items) _items[kv.Key] = kv.Value;
            foreach (var c in other._chunks) { c._parent = this; _chunks.Add(c); }
        }
        #endregion
    }

    /// <summary>A root chunk that serialises itself to bytes.</summary>
    public partial class GH_LooseChunk : GH_Chunk
    {
        static readonly byte[] Magic = { (byte)'G', (byte)'H', (byte)'S', (byte)'1' };

        public GH_LooseChunk(string name) : base(name) { }

        public byte[] Serialize_Binary()
        {
            using (var ms = new MemoryStream())
            using (var w = new BinaryWriter(ms))
            {
                w.Write(Magic);
                WriteTo(w);
                return ms.ToArray();
            }
        }

        /// <summary>Reads bytes written by Serialize_Binary; bytes of another form leave the chunk empty.</summary>
        public bool Deserialize_Binary(byte[] data)
        {
            try
            {
                using (var r = new BinaryReader(new MemoryStream(data)))
                {
                    if (!r.ReadBytes(4).SequenceEqual(Magic)) return false;
                    CopyFrom(ReadFrom(r, null));
                    return true;
                }
            }
            catch (Exception e) when (e is IOException || e is InvalidDataException || e is ArgumentException)
            {
                return false;
            }
        }
    }

    /// <summary>A document archive: one root chunk, written to and read from a file.</summary>
    public partial class GH_Archive
    {
        GH_LooseChunk _root = new GH_LooseChunk("Archive");
        public string Path { get; set; }
        public GH_IWriter GetRootNode => _root;
        public GH_IReader RootNode => _root;

        /// <summary>
        /// createBackup is ignored here and no copy of an existing file is kept, unlike GH_IO,
        /// which keeps a backup of the old file when asked.
        /// </summary>
        public bool WriteToFile(string path, bool overwrite, bool createBackup)
        {
            if (!overwrite && File.Exists(path)) return false;
            Path = path;
            _root.ArchiveLocation = path;
            File.WriteAllBytes(path, _root.Serialize_Binary());
            return true;
        }

        /// <summary>
        /// Only the byte form written by WriteToFile is read here, unlike GH_IO, which also opens
        /// the host's binary and XML document archives.
        /// </summary>
        public bool ReadFromFile(string path)
        {
            if (!File.Exists(path)) return false;
            Path = path;
            var root = new GH_LooseChunk("Archive") { ArchiveLocation = path };
            if (!root.Deserialize_Binary(File.ReadAllBytes(path))) return false;
            _root = root;
            return true;
        }
    }
}
