/*
 * Builds Tekla assemblies, one per index i, from MainObjects[i] and SecondaryObjectGroups[i].
 * ModifyObjects first checks every incoming assembly. Any that is null, has an invalid identifier
 * or cannot be selected gets a fresh model assembly, taken from a newly inserted dummy beam whose
 * identifier is recorded in _dummyObjects. PreModifyObject then uses a second, temporary dummy
 * beam as main part while it strips the old members, adds the new main and secondary objects,
 * removes and deletes that dummy, and applies name and numbering. Recorded dummies are deleted
 * when PreModifyObject meets one as an old main part, or on cancellation.
 */
using GH_IO.Serialization;
using Grasshopper;
using Grasshopper.Kernel;
using AllaTo.Types;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Tekla.Structures;
using Tekla.Structures.Model;
using Tekla.Structures.Model.Operations;
using TSMA = Tekla.Structures.Model.Assembly;

namespace AllaTo.Tools
{
    internal class AssemblySolverInput : SolverInput<TSMA>
    {
        /// <summary>
        /// Keyed by identifier, and holding only dummy beams inserted with storeId true, so
        /// PreModifyObject can recognise and delete them and OnCancel can clean up whatever
        /// remains.
        /// </summary>
        private ConcurrentDictionary<Identifier, ModelObject> _dummyObjects = new ConcurrentDictionary<Identifier, ModelObject>();
        private IList<AssemblyAttributes> _assemblyAttributes;

        public string AssemblyComponentGuid { get; set; }
        public TSMA.AssemblyTypeEnum AssemblyTargetType { get; set; }

        public IList<ModelObject> MainObjects { get; set; }
        public IList<List<ModelObject>> SecondaryObjectGroups { get; set; }
        public IList<AssemblyAttributes> AssemblyAttributes
        {
            get { return _assemblyAttributes; }
            // Derives the base Phases and UDAs lists index by index, with a null entry for a null
            // attribute; e.g. [a with phase, null] gives Phases [phase, null]. A list where no
            // entry has a value becomes null, and assigning null leaves Phases and UDAs untouched.
            set
            {
                if (value != null)
                {
                    var assemblyPhases = value.Select(a => a == null ? null : ExtractPhase(a.UDAs)).ToList();
                    Phases = assemblyPhases.Any(p => p.HasValue) ? assemblyPhases : null;

                    var assemblyUDAs = value.Select(a => a == null ? null : a.UDAs).ToList();
                    UDAs = assemblyUDAs.Any(u => u != null) ? assemblyUDAs : null;
                }
                _assemblyAttributes = value;
            }
        }

        public override int Count
        {
            get
            {
                // Secondary groups take precedence: 2 main objects and 3 groups give 3. An empty
                // group list falls back to MainObjects.
                if (SecondaryObjectGroups != null && SecondaryObjectGroups.Any())
                    return SecondaryObjectGroups.Count;
                else if (MainObjects != null && MainObjects.Any())
                    return MainObjects.Count;
                return 0;
            }
        }

        public override ModelObject NewModelObject()
        {
            return new TSMA();
        }

        /// <summary>
        /// Inserts an untracked dummy beam and returns the assembly Tekla creates for it; the
        /// caller must delete that dummy itself, as PreModifyObject does in its finally block.
        /// </summary>
        private Assembly NewAssemblyUsingDummyPart()
        {
            var dummyPart = GetDummyPart(false);
            var ass = dummyPart.GetAssembly();
            return ass;
        }

        /// <summary>
        /// Gives the passed assembly object a real model identity by copying the identifier of a
        /// tracked dummy beam's assembly onto it; the dummy stays its main part until
        /// PreModifyObject replaces and deletes it.
        /// </summary>
        private void InitializeAssemblyUsingDummyPart(Assembly assToAssign)
        {
            var dummyPart = GetDummyPart(true);
            var newAss = dummyPart.GetAssembly();

            assToAssign.Identifier = newAss.Identifier;
            assToAssign.Modify();
        }

        /// <summary>
        /// Inserts a beam with profile "0*0" from (0,0) to (0,10); with storeId true it is recorded
        /// in _dummyObjects, and TryAdd ignores an identifier already present.
        /// </summary>
        private Part GetDummyPart(bool storeId = true)
        {
            var beam = new Beam();
            beam.StartPoint = new Tekla.Structures.Geometry3d.Point(0, 0);
            beam.EndPoint = new Tekla.Structures.Geometry3d.Point(0, 10);
            beam.Profile.ProfileString = "0*0";
            beam.Insert();

            if (storeId)
                _dummyObjects.TryAdd(beam.Identifier, beam);

            return beam;
        }

        // Method is called to check errors before solution since assemblies must be re-created
        public override bool ModifyObjects(IList<ModelObject> modelObjects, out List<string> errorMessages,
            CancellationToken token = default(CancellationToken))
        {
            // The return value reports only whether any assembly was recreated; the error messages
            // come from the base ModifyObjects.
            var recreatedAssemblies = false;
            for (var i = 0; i < modelObjects.Count; i++)
            {
                var ass = (TSMA)modelObjects[i];

                // Trigger exception of not valid ass...
                try
                {
                    // GetMainPart serves as a probe: if it throws, the identifier is reset to an
                    // empty one so the check below recreates the assembly.
                    if (ass != null && ass.Identifier.IsValid())
                        ass.GetMainPart();
                }
                catch (Exception)
                {
                    ass.Identifier = new Identifier();
                }

                // Null list entries are replaced in place, so the caller's list afterwards holds
                // the new assembly objects.
                if (ass == null || !ass.Identifier.IsValid() || !ass.Select())
                {
                    if (ass == null)
                        modelObjects[i] = ass = new TSMA();
                    InitializeAssemblyUsingDummyPart(ass);
                    recreatedAssemblies = true;
                }
            }

            base.ModifyObjects(modelObjects, out errorMessages, token);

            return recreatedAssemblies;
        }

        protected override void PreModifyObject(int i, TSMA ass)
        {
            // Untracked dummy that becomes the main part while the old members are removed; it is
            // removed again after the new members are in place and always deleted in the finally
            // block.
            var dummyPart = GetDummyPart(storeId: false);

            try
            {
                var oldSecondaries = AssemblyHelper.GetAssemblySecondaries(ass);
                var oldMainPart = ass.GetMainPart();

                // The old main part joins the removal list, so after the loop the assembly holds
                // only the dummy.
                if (oldMainPart != null)
                    oldSecondaries.Add(oldMainPart);

                ass.Add(dummyPart);
                ass.Modify();
                ass.SetMainPart(dummyPart);

                foreach (var os in oldSecondaries)
                {
                    ass.Remove(os);
                }

                ass.Modify();

                // There is a bug in TS: SetMainPart cannot be executed on the same ModelObject if any children where deleted in advance
                // TS then simply removes all parts from assembly and deletes all corresponding UDAs
                if (oldMainPart != null && _dummyObjects.Keys.Any(d => d.Equals(oldMainPart.Identifier)))
                {
                    oldMainPart.Delete();
                    _dummyObjects.TryRemove(oldMainPart.Identifier, out _);
                }

                // Marks that MainObjects covers this index, so the first secondary object must not
                // claim the main part.
                var hadMainObjects = false;
                Part assMainPart = null;
                // The Count > i check means indices beyond MainObjects get no main object; the
                // list is not reused for them.
                if (MainObjects != null && MainObjects.Count > i)
                {
                    hadMainObjects = true;
                    var mainObj = MainObjects.ElementAtOrLast(i);
                    // An assembly main object is nested as a sub-assembly; its main part is
                    // resolved by GetMainPart below.
                    if (mainObj is TSMA)
                        ass.Add(mainObj as TSMA);
                    else if (mainObj is IAssemblable)
                        ass.Add(mainObj as IAssemblable);

                    // If no part can be resolved, no main part is set here.
                    assMainPart = GetMainPart(mainObj);
                    if (assMainPart != null)
                    {
                        ass.Modify();
                        ass.SetMainPart(assMainPart);
                        ass.Modify();
                    }
                }

                if (SecondaryObjectGroups != null && SecondaryObjectGroups.Count > i)
                {
                    var secObjList = SecondaryObjectGroups.ElementAtOrLast(i);

                    for (var j = 0; j < secObjList.Count; j++)
                    {
                        var secObj = secObjList[j];

                        // Objects not yet in the model are skipped, as are objects that are
                        // neither assemblies nor IAssemblable.
                        if (!secObj.Identifier.IsValid())
                            continue;

                        if (secObj is TSMA || secObj is IAssemblable)
                        {
                            if (secObj is TSMA)
                                ass.Add(secObj as TSMA);
                            else
                            {
                                if (hadMainObjects && assMainPart != null && secObj.Identifier.Equals(assMainPart.Identifier))
                                    continue; // Avoid adding main obj twice
                                else if (AssemblyTargetType == TSMA.AssemblyTypeEnum.BOLT_ASSEMBLY && secObj is Part)
                                {
                                    var ssOwner = (secObj as IAssemblable).GetAssembly();
                                    // A part with no owner, or already owned by this assembly,
                                    // gets a new owner built from an untracked dummy: add the
                                    // part, make it main, remove the dummy, and delete it in
                                    // finally.
                                    if (ssOwner == null || ssOwner.Identifier.Equals(ass.Identifier))
                                    {
                                        ssOwner = NewAssemblyUsingDummyPart();
                                        var dummyMainPart = ssOwner.GetMainPart();

                                        try
                                        {
                                            ssOwner.Add(secObj as IAssemblable);
                                            ssOwner.Modify();

                                            if (secObj is Part)
                                            {
                                                ssOwner.SetMainPart(secObj as Part);
                                                ssOwner.Modify();
                                            }

                                            ssOwner.Remove(dummyMainPart);
                                            ssOwner.Modify();
                                        }
                                        catch (Exception e)
                                        {
                                            throw e;
                                        }
                                        finally
                                        {
                                            dummyMainPart.Delete();
                                        }

                                        ass.Add(ssOwner);
                                    }
                                    else
                                    {
                                        // An existing foreign owner is reused: the part becomes
                                        // its main part and every other part is removed, so the
                                        // owner holds only this part.
                                        if (secObj is Part)
                                        {
                                            ssOwner.SetMainPart(secObj as Part);
                                            ssOwner.Modify();
                                        }

                                        foreach (var part in AssemblyHelper.GetAssemblyParts(ssOwner))
                                        {
                                            if (!part.Identifier.Equals(secObj.Identifier))
                                                ssOwner.Remove(part);
                                        }

                                        ssOwner.Modify();
                                        ass.Add(ssOwner);
                                    }
                                }
                                else
                                    ass.Add(secObj as IAssemblable);
                            }

                            // Without a main object, the first group entry supplies the main part.
                            // If that entry was skipped above, no main part is set from the group.
                            if (j == 0 && !hadMainObjects)
                            {
                                assMainPart = GetMainPart(secObjList.First());

                                if (assMainPart != null)
                                {
                                    ass.Modify();
                                    ass.SetMainPart(assMainPart);
                                    ass.Modify();
                                }
                            }
                        }
                    }
                }

                // The dummy is removed only after the real members are added; the finally block
                // deletes it even when an exception escapes.
                ass.Remove(dummyPart);
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {

                dummyPart.Delete();
            }

            // Modify runs only when name and numbering were actually set.
            if (ApplyAssemblyAttributes(i, ass))
                ass.Modify();

            // Re-reads the assembly from the model after all the modifications above, before the
            // base hook runs.
            ass.Select();

            base.PreModifyObject(i, ass);
        }

        /// <summary>
        /// Returns the main part of an assembly, the object itself for a part, the first child part
        /// of a custom part or component, or the first part of a pour object; any other type yields
        /// null.
        /// </summary>
        private Part GetMainPart(ModelObject mo)
        {
            Part mainPart = null;

            // Assembly: use main part -> could be changed afterwards !
            if (mo is Assembly)
                mainPart = (mo as Assembly).GetMainPart() as Part;

            // Part
            else if (mo is Part)
                mainPart = mo as Part;

            // CustomPart or Component
            else if (mo is CustomPart || mo is Component)
            {
                ModelObjectEnumerator enumerator = mo.GetChildren();
                var children = new List<ModelObject>();
                while (enumerator.MoveNext())
                    children.Add(enumerator.Current);

                mainPart = children.FirstOrDefault(c => c is Part) as Part;
            }

            else if (mo is PourObject)
            {
                ModelObjectEnumerator enumerator = (mo as PourObject).GetParts();
                var parts = new List<ModelObject>();
                while (enumerator.MoveNext())
                    parts.Add(enumerator.Current);

                mainPart = parts.FirstOrDefault(p => p is Part) as Part;
            }
            return mainPart;
        }

        private bool ApplyAssemblyAttributes(int i, Assembly ass)
        {
            if (AssemblyAttributes == null || !AssemblyAttributes.Any())
                return false;

            // Uses the entry ElementAtOrLast returns for index i; a null entry or an absent list
            // returns false, so no extra Modify happens.
            var assAttr = AssemblyAttributes.ElementAtOrLast(i);
            if (assAttr == null)
                return false;

            ass.Name = assAttr.Name;
            ass.AssemblyNumber = new NumberingSeries(
                assAttr.AssemblyNumber.Prefix,
                assAttr.AssemblyNumber.StartNumber);

            return true;
        }

        protected override void OnCancel()
        {
            // Tracked dummies are deleted before the base cancellation runs.
            RemoveDummyObjects();
            base.OnCancel();
        }

        private void RemoveDummyObjects()
        {
            // Iterates over a snapshot, so entries can be removed during the loop; entries with
            // invalid identifiers are only dropped from tracking, not deleted.
            foreach (var item in _dummyObjects.ToList())
            {
                if (item.Key.IsValid())
                {
                    item.Value.Delete();
                }
                _dummyObjects.TryRemove(item.Key, out _);
            }
        }
    }
}
