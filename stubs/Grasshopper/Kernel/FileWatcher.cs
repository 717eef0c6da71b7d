// Stand-in for the host SDK's file watcher: calls back when a watched file changes on disk.
using System;
using System.IO;

namespace Grasshopper.Kernel
{
    [Flags]
    public enum GH_FileWatcherEvents { Changed = 1, Created = 2, Deleted = 4, Renamed = 8, All = 15 }

    public partial class GH_FileWatcher : IDisposable
    {
        public delegate void FileChangedSimple(GH_FileWatcher sender, string filename, WatcherChangeTypes change);

        readonly FileSystemWatcher _watcher;
        readonly FileChangedSimple _callback;

        GH_FileWatcher(string path, GH_FileWatcherEvents events, FileChangedSimple callback)
        {
            _callback = callback;
            _watcher = new FileSystemWatcher(Path.GetDirectoryName(Path.GetFullPath(path)), Path.GetFileName(path));
            FileSystemEventHandler handler = (s, e) => Raise(e.FullPath, e.ChangeType);
            if (events.HasFlag(GH_FileWatcherEvents.Changed)) _watcher.Changed += handler;
            if (events.HasFlag(GH_FileWatcherEvents.Created)) _watcher.Created += handler;
            if (events.HasFlag(GH_FileWatcherEvents.Deleted)) _watcher.Deleted += handler;
            if (events.HasFlag(GH_FileWatcherEvents.Renamed)) _watcher.Renamed += (s, e) => Raise(e.FullPath, e.ChangeType);
        }

        public static GH_FileWatcher CreateFileWatcher(string path, GH_FileWatcherEvents events, FileChangedSimple callback) =>
            new GH_FileWatcher(path, events, callback);

        public bool Active { get => _watcher.EnableRaisingEvents; set => _watcher.EnableRaisingEvents = value; }
        /// <summary>Callbacks for the default thread wait until the document's next solution runs them there.</summary>
        public bool InvokeOnDefaultThread { get; set; }

        static readonly System.Collections.Concurrent.ConcurrentQueue<Action> Pending = new System.Collections.Concurrent.ConcurrentQueue<Action>();

        void Raise(string file, WatcherChangeTypes change)
        {
            if (InvokeOnDefaultThread) Pending.Enqueue(() => _callback(this, file, change));
            else _callback(this, file, change);
        }

        internal static void RunPending()
        {
            while (Pending.TryDequeue(out var a)) a();
        }
        public void Dispose() => _watcher.Dispose();
    }
}
