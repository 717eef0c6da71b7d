/*
 * Defines what a solver needs from an input and gives a base implementation for a model object
 * type T. ModifyObjects walks the objects by index, modifies those already in the model, inserts
 * the rest and reports whether any insert happened, which decides whether the solver saves GUIDs.
 * Subclasses supply Count and NewModelObject and can hook in before modifying, after inserting and
 * after modifying, where the default applies per-index phases and user attributes. ExtractPhases
 * pulls Phase entries out of attribute sets.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    public interface ISolverInput
    {
        int Count { get; }
        Tekla.Structures.Model.ModelObject NewModelObject();
        IList<int?> Phases { get; set; }
        IList<Attributes> UDAs { get; set; }
        IList<Tekla.Structures.Model.ModelObject> ModelObjects { get; set; }
        bool AlwaysRegenerate { get; }
        bool ModifyObjects(IList<Tekla.Structures.Model.ModelObject> modelObjects, out List<string> errorMessages, CancellationToken token = default(CancellationToken));
        Type GetModelObjectType();
    }

    public abstract class SolverInput<T> : ISolverInput where T : Tekla.Structures.Model.ModelObject
    {
        protected SolverInput() { }

        /// <summary>
        /// Static in a generic class, so one dictionary is shared by all inputs with the same T; it
        /// holds the last input hash seen per model object.
        /// </summary>
        private static Dictionary<Tekla.Structures.Model.ModelObject, string> _oldInputHashes = new Dictionary<Tekla.Structures.Model.ModelObject, string>();

        protected object _lockObject;

        public abstract int Count { get; }
        public abstract Tekla.Structures.Model.ModelObject NewModelObject();
        public IList<int?> Phases { get; set; }
        public IList<Attributes> UDAs { get; set; }
        public IList<Tekla.Structures.Model.ModelObject> ModelObjects { get; set; }
        public virtual bool AlwaysRegenerate => false;

        public Type GetModelObjectType()
        {
            return typeof(T);
        }

        /// <summary>
        /// Reports a change when no hash is stored, the stored hash is null or it differs, and
        /// stores the new hash in every case; with the default GetInputHash returning null, every
        /// call reports a change.
        /// </summary>
        private bool InputHasChanged(int i, Tekla.Structures.Model.ModelObject obj)
        {
            bool result = false;
            string newInputHash = GetInputHash(i);
            string oldInputHash = "";

            if(!_oldInputHashes.TryGetValue(obj, out oldInputHash) || oldInputHash == null || oldInputHash != newInputHash)
            {
                result = true;
            }
            _oldInputHashes[obj] = newInputHash;
            return result;
        }

        protected virtual string GetInputHash(int i)
        {
            return null;
        }

        public virtual bool ModifyObjects(IList<Tekla.Structures.Model.ModelObject> modelObjects, out List<string> errorMessages, CancellationToken token = default(CancellationToken))
        {
            bool committed = false;
            errorMessages = new List<string>();
            for (int i = 0; i < modelObjects.Count; i++)
            {
                // A default token is never checked; on cancellation OnCancel runs once and the
                // loop stops, leaving objects already handled as they are.
                if (token != default(CancellationToken) && token.IsCancellationRequested)
                {
                    OnCancel();
                    break;
                }
                T obj = (T)modelObjects[i];
                bool objIsInModel;
                try
                {
                    // Present means a valid identifier that Select can find; an
                    // IndexOutOfRangeException here counts the object as present.
                    objIsInModel = obj.Identifier.IsValid() && obj.Select();
                }
                catch (IndexOutOfRangeException)
                {
                    objIsInModel = true;
                }

                PreModifyObject(i, obj);

                try
                {
                    // Without a shared _lockObject each object is locked on itself, which only
                    // serializes work on that same object.
                    lock (_lockObject ?? (object)obj)
                    {
                        // Rechecked inside the lock, so the insert-or-modify choice uses the
                        // identifier as it is once the lock is held.
                        objIsInModel &= obj.Identifier.IsValid();
                        if (objIsInModel)
                        {
                            // A failed Modify adds a message but does not set committed, which
                            // only inserts do.
                            if (!obj.Modify())
                            {
                                string msg = $"Failed to modify {obj.GetType().ToShortString()} # {i}";
                                errorMessages.Add(msg);

                            }
                        }
                        else
                        {
                            try
                            {
                                bool inserted = false;
                                if (!obj.Insert())
                                {
                                    // For a SurfaceTreatment a false Insert is not taken as
                                    // failure if the object then has a valid identifier and can be
                                    // selected.
                                    if (obj is SurfaceTreatment)
                                    {
                                        inserted = obj.Identifier.IsValid() && obj.Select();

                                        var GUID = new Model().GetGUIDByIdentifier(obj.Identifier);
                                        var id = new Model().GetIdentifierByGUID(obj.Identifier.GUID.ToString());

                                        Console.WriteLine(GUID + " " + id);

                                    }
                                } else
                                {
                                    inserted = true;
                                }

                                if (inserted)
                                {
                                    committed = true;
                                    objIsInModel = true;

                                    // A true result from PostInsertObject asks for one more Modify
                                    // to store changes made after the insert.
                                    if (PostInsertObject(i, obj))
                                    {
                                        obj.Modify();
                                    }
                                }
                                else
                                {
                                    string msg = $"Failed to insert {obj.GetType().ToShortString()} # {i}";
                                    errorMessages.Add(msg);
                                }
                            }
                            catch (ArgumentException e)
                            {
                                string msg = $"Failed to insert {obj.GetType().ToShortString()} # {i}: {e.Message}";
                                errorMessages.Add(msg);
                            }
                        }
                    }

                    // Runs for every object, whether inserted, modified or failed, but only
                    // objects in the model get the follow-up Modify; the default sets phase and
                    // user attributes and returns false.
                    if (PostModifyObject(i, obj))
                    {
                        if (objIsInModel)
                        {
                            obj.Modify();
                        }
                    }
                }
                catch (ArgumentException e)
                {
                    string msg = $"Failed to insert or modify {obj.GetType().ToShortString()} # {i}: {e.Message}";
                    errorMessages.Add(msg);
                }
            }
            return committed;
        }

        protected virtual void PreModifyObject(int i, T obj) { }

        protected virtual bool PostInsertObject(int i, T obj)
        {
            return false;
        }

        protected virtual bool PostModifyObject(int i, T obj)
        {
            SetPhase(i, obj);
            ApplyUDAs(i, obj);
            return false;
        }

        protected virtual void OnCancel() { }

        private void SetPhase(int i, T obj)
        {
            // Nothing is set when there are no phases or the chosen entry is null.
            if (Phases == null || !Phases.Any()) return;
            var phase = Phases.ElementAtOrLast(i);
            if (phase != null) obj.SetPhase(new Phase(phase.Value));
        }

        private void ApplyUDAs(int i, T obj)
        {
            if (UDAs == null || !UDAs.Any()) return;
            var uda = UDAs.ElementAtOrLast(i);
            ApplyUDAs(obj, uda);
        }

        protected void ApplyUDAs(T obj, Attributes UDAs)
        {
            if (UDAs == null) return;

            // Only string, int and double values are written; values of any other type are
            // skipped.
            foreach (var kvp in UDAs)
            {
                string key = kvp.Key;
                Type valueType = kvp.Value.GetType();
                if (valueType == typeof(string))
                    obj.SetUserProperty(key, (string)kvp.Value);
                else if (valueType == typeof(int))
                    obj.SetUserProperty(key, (int)kvp.Value);
                else if (valueType == typeof(double))
                    obj.SetUserProperty(key, (double)kvp.Value);
            }
        }

        /// <summary>
        /// Returns null when there are no attributes or none holds an int Phase; e.g. [{Phase: 2},
        /// {}] gives [2, null]. Each Phase taken is removed from its attribute set, so it is not
        /// also written as a user attribute.
        /// </summary>
        protected List<int?> ExtractPhases(IList<Attributes> attributes)
        {
            if (attributes == null) return null;

            var phases = attributes.Select(a => ExtractPhase(a)).ToList();
            if (!phases.Any(p => p != null)) return null;

            return phases;
        }

        protected int? ExtractPhase(Attributes attributes)
        {
            if (attributes == null) return null;
            // A Phase of any type other than int is left in the attributes and gives null.
            if (attributes.ContainsKey("Phase") && attributes["Phase"] is int)
            {
                int? phase = (int)attributes["Phase"];
                attributes.Remove("Phase");
                return phase;
            }
            return null;
        }
    }
}
