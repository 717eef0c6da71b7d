/*
 * Keeps the list of model objects one solver owns and brings it into line with each new input,
 * either by adopting objects the input already references or by growing, shrinking and
 * regenerating its own generated objects. Generated objects are matched to model objects across
 * sessions through a GUID file, indexed by position. Async runs go through an ActionHandler and a
 * CancellationTokenSource that each new run cancels and replaces. Every update or clear is wrapped
 * in TeklaSolverService.SolvingStarted and SolvingFinished.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using AllaTo.Structs;
using System.Linq;
using Tekla.Structures.Model.Operations;
using TSM = Tekla.Structures.Model;

namespace AllaTo.Tools
{
    public class Solver
    {
        public string DebugId;
        public int LastIterationNumber { get; set; }
        /// <summary>
        /// Returns a copy of the first _visibleCount objects; e.g. 5 cached objects with
        /// _visibleCount 3 gives the first 3, while the other 2 stay cached for reuse.
        /// </summary>
        public List<TSM.ModelObject> VisibleObjects { get { return _objects.GetRange(0, Math.Min(_visibleCount, _objects.Count)).ToList(); } }

        public PassNumberEnum PassNumber { get; set; }
        public bool AwaitsSecondPass { get; set; }
        public bool NoGuidMapping { get; set; }

        public bool NoCommits { get; set; }
        public enum PassNumberEnum
        {
            First,
            Second
        }

        private ActionHandler _actions;
        private string _guidsFilePath;
        private List<TSM.ModelObject> _objects;
        /// <summary>
        /// Written to the GUID file for objects without a valid identifier, so every position in
        /// the file still lines up with its object index.
        /// </summary>
        internal static readonly string _invalidObjectGuid = "feed02de-9e69-4c49-8cd3-b6b365061356";
        private int _visibleCount;
        private CancellationTokenSource _cancellationTokenSource;
        private object _objectListLock;

        public Solver(object objectListLock = null)
        {
            _actions = new ActionHandler();
            _objects = new List<TSM.ModelObject>();
            _cancellationTokenSource = new CancellationTokenSource();
            // Passing the same lock object to several solvers makes their generated-object updates
            // and cache clears run one at a time.
            _objectListLock = objectListLock ?? new object();
            LastIterationNumber = 0;
            PassNumber = PassNumberEnum.First;
            AwaitsSecondPass = false;
            NoGuidMapping = false;
            NoCommits = false;
        }

        public void SetLockObject(object objectListLock)
        {
            if (objectListLock == null) return;
            _objectListLock = objectListLock;
        }

        public void Solve(ISolverInput input, Action beforeStart = null, string guidsFilePath = null)
        {
            // Cancels any async run and queued actions before working on the calling thread;
            // beforeStart runs on the thread pool and is waited for.
            _cancellationTokenSource.Cancel();
            _actions.Cancel();

            if (beforeStart != null) Task.Run(beforeStart).Wait();

            if (input.ModelObjects != null)
            {
                UpdateReferencedObjects(input);
            }
            else
            {
                UpdateGeneratedObjects(input, guidsFilePath);
            }
        }

        public void SolveAsync(ISolverInput input, Action beforeStart = null, Action onCompleted = null, Action onCancel = null, Action<Exception> onException = null, string guidsFilePath = null)
        {
            // The old source is cancelled so a running pass stops, then replaced; the token is
            // captured in a local so the queued work keeps its own token after a later call
            // replaces the source.
            _cancellationTokenSource.Cancel();
            _cancellationTokenSource = new CancellationTokenSource();
            CancellationToken token = _cancellationTokenSource.Token;

            Action a = () =>
            {
                if (beforeStart != null) Task.Run(beforeStart).Wait();

                if (input.ModelObjects != null)
                {
                    UpdateReferencedObjects(input, token);
                }
                else
                {
                    UpdateGeneratedObjects(input, guidsFilePath, token);
                }
            };
            _actions.RunNext(a, onCancel, onException);
            _actions.Run(onCompleted, null);
        }

        public void Cancel(bool async, bool deleteObjects)
        {

            _cancellationTokenSource.Cancel();
            // Without deleteObjects only the token is cancelled, and the cached objects stay both
            // in the model and in the list.
            if (deleteObjects)
            {
                _actions.RunNext(() => ClearObjectCache(false, deleteObjects));
            }
        }

        /// <summary>
        /// Forgets the GUID file and the object list without deleting anything from the model, so
        /// the current objects stay and the next solve starts with an empty list.
        /// </summary>
        public void Bake()
        {
            FileHandler.DeleteGuids(_guidsFilePath);
            _objects.Clear();
            _guidsFilePath = null;
        }

        private void UpdateReferencedObjects(ISolverInput input, CancellationToken cancellationToken = default(CancellationToken))
        {
            // All referenced objects count as visible; error messages are joined by newlines and
            // thrown, with SolvingFinished still called in the finally block.
            _objects = input.ModelObjects.ToList();
            _visibleCount = _objects.Count;

            TeklaSolverService.SolvingStarted();
            try
            {
                input.ModifyObjects(input.ModelObjects, out List<string> errorMessages, cancellationToken);
                if (errorMessages.Any())
                {
                    throw new Exception(string.Join("\n", errorMessages));
                }
            }
            finally
            {
                TeklaSolverService.SolvingFinished(cancellationToken);
            }
        }

        private void UpdateGeneratedObjects(ISolverInput input, string guidsFilePath = null, CancellationToken cancellationToken = default(CancellationToken))
        {
            if (NoGuidMapping) guidsFilePath = null;
            lock (_objectListLock)
            {
                TeklaSolverService.SolvingStarted();
                try
                {
                    // A changed GUID file path drops the cached objects from the list without
                    // deleting them, because they belong to the old mapping; NoGuidMapping above
                    // makes the path null.
                    if (guidsFilePath != _guidsFilePath)
                    {
                        _objects.Clear();
                        _guidsFilePath = guidsFilePath;
                    }

                    // Deletes every cached object from the model first, so the steps below create
                    // all of them anew.
                    if (input.AlwaysRegenerate)
                    {
                        foreach (var @object in _objects)
                        {
                            @object.Delete();
                        }
                        _objects.Clear();
                    }

                    int oldcount = _objects.Count;
                    int oldVisibleCount = Math.Min(_visibleCount, oldcount);
                    int newcount = input.Count;
                    _visibleCount = newcount;
                    // Shrinking: e.g. 5 visible objects and a new count of 3 deletes objects 3 and
                    // 4 and resets their identifiers, but keeps them in the list so growing back
                    // reuses them and ModifyObjects inserts them again. A failure on one object is
                    // ignored so the rest still run.
                    if (newcount < oldVisibleCount)
                    {
                        for (int i = newcount; i < oldVisibleCount; i++)
                        {
                            try
                            {
                                if (_objects[i].Identifier.IsValid())
                                {
                                    _objects[i].Delete();
                                    _objects[i].Identifier = new Tekla.Structures.Identifier();
                                }
                            }
                            catch { }
                        }
                    }
                    // Growing: e.g. 3 cached objects, a new count of 5 and a GUID file with 4
                    // entries creates objects 3 and 4, maps object 3 onto its model object by GUID
                    // and leaves object 4 to be inserted.
                    if (newcount > oldcount)
                    {
                        List<string> guids = FileHandler.LoadGuids(_guidsFilePath) ?? new List<string>();
                        for (int i = oldcount; i < newcount; i++)
                        {
                            var newObject = input.NewModelObject();
                            if (guids.Count > i)
                                newObject.Identifier = ModelInteractor.Model.GetIdentifierByGUID(guids[i]);
                            _objects.Add(newObject);
                        }
                    }

                    // Only the first newcount objects are modified; GUIDs for the whole list,
                    // hidden ones included, are saved only when ModifyObjects reports an insert.
                    if (input.ModifyObjects(_objects.GetRange(0, newcount), out List<string> errorMessages, cancellationToken))
                    {
                        // save GUIDs

                        FileHandler.SaveGuids(_guidsFilePath, _objects.Select(b => b.Identifier.IsValid() ? ModelInteractor.Model.GetGUIDByIdentifier(b.Identifier) : _invalidObjectGuid));
                    }

                    if (errorMessages.Any())
                    {
                        throw new Exception(string.Join("\n", errorMessages));
                    }
                }
                finally
                {
                    // NoCommits keeps SolvingFinished from committing this run's model changes.
                    bool success = !NoCommits;
                    TeklaSolverService.SolvingFinished(cancellationToken, success, DebugId);
                }
            }
        }
        /// <summary>
        /// Clear the internal cache of model objects.
        /// </summary>
        /// <param name="async">should the clear be done asynchronously</param>
        /// <param name="deleteObjects">should the model objects in the cache be deleted</param>
        public void ClearObjectCache(bool async = true, bool deleteObjects = false)
        {
            // Async clears are queued behind pending work; the sync path cancels queued actions
            // and clears on the calling thread.
            _cancellationTokenSource.Cancel();
            if (async)
            {
                _actions.RunNext(() => ClearObjectCacheExecutor(deleteObjects));
            }
            else
            {
                _actions.Cancel();
                ClearObjectCacheExecutor(deleteObjects);
            }
        }

        private void ClearObjectCacheExecutor(bool deleteObjects = false)
        {
            lock (_objectListLock)
            {
                TeklaSolverService.SolvingStarted();
                try
                {
                    if (deleteObjects)
                    {
                        // Only visible objects are deleted, since hidden ones were already deleted
                        // when the count shrank.
                        for (int i = 0; i < Math.Min(_visibleCount, _objects.Count); i++)
                        {
                            try
                            {
                                if (_objects[i].Identifier.IsValid())
                                {
                                    _objects[i].Delete();
                                }
                            }
                            catch { }
                        }
                    }
                    _objects.Clear();
                }
                finally
                {
                    TeklaSolverService.SolvingFinished();
                }
            }
        }
    }
}
