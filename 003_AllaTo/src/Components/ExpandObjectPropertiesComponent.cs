/*
 * Builds one output for each public field and non-indexed property of the objects wrapped in the
 * input tree, then fills each output with that member's values. When the input wiring changes,
 * UpdateOutputParams reads the incoming data and gets the sorted member names of the first
 * non-null object from GetPropertyNames. It then adds or removes outputs to match. SolveInstance
 * checks the outputs against those names; on a mismatch it schedules a rebuild and re-solve
 * instead of writing data. Otherwise GetProperties collects one value per object per member, and
 * ToDataTree places each value under the path of its source item, spreading collections into
 * branches.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using AllaTo.Properties;
using AllaTo.Tools;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;

namespace AllaTo.Components
{
    /// <summary>
    /// Implements IGH_VariableParameterComponent but refuses every insert and remove, so outputs
    /// change only through UpdateOutputParams.
    /// </summary>
    public class ExpandObjectPropertiesComponent : TeklaComponentBase, IGH_VariableParameterComponent
    {
        /// <summary>
        /// Kept so UpdateOutputParams can look the input up by name when its sources change.
        /// </summary>
        IGH_Param _inputParam;
        public ExpandObjectPropertiesComponent() : base(ParamInfos.ExpandObjectPropertiesComponent) { }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            _inputParam = new Param_GenericObject()
            {
                Name = ParamInfos.ObjectToExpand.Name,
                NickName = ParamInfos.ObjectToExpand.NickName,
                Description = ParamInfos.ObjectToExpand.Description,
                Access = GH_ParamAccess.tree
            };
            pManager.AddParameter(_inputParam);

            // Rebuilding the outputs on wiring changes lets member outputs appear as soon as a
            // source is connected, before any solution runs.
            Params.ParameterSourcesChanged += (sender, e) =>
            {
                UpdateOutputParams();
            };
        }

        /// <summary>
        /// There are no fixed outputs; all of them are created at runtime from the member names of
        /// the input objects.
        /// </summary>
        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            // Do nothing
        }

        private void UpdateOutputParams()
        {
            // A locked component keeps its current outputs.
            if (Locked)
                return;

            var inputIndex = Params.IndexOfInputParam(_inputParam.Name);
            if (inputIndex < 0)
                return;

            var inputParam = Params.Input[inputIndex];
            // Collects data now so VolatileData reflects the newly connected sources rather than
            // the previous solution.
            inputParam.CollectData();

            var objectGoos = inputParam.VolatileData.AllData(false);

            var propertyNames = GetPropertyNames(objectGoos);
            // Null when no non-null object is found; the outputs are then left as they are.
            if (propertyNames == null)
                return;

            var outputNames = Params.Output.Select(p => p.Name).ToList();
            // Outputs are matched to members purely by name: stale names are unregistered, and new
            // names get a fresh parameter.
            var removedOutputs = outputNames.Except(propertyNames).ToList();
            foreach (var outputName in removedOutputs)
            {
                var outputParam = Params.Output[Params.IndexOfOutputParam(outputName)];
                Params.UnregisterOutputParameter(outputParam, true);
            }
            var missingNames = propertyNames.Except(outputNames).ToList();
            foreach (var outputName in missingNames)
            {
                var param = GetGHParameter(outputName);
                Params.RegisterOutputParam(param);
            }

            // Sorting by name keeps the output order aligned with the alphabetical list from
            // GetPropertyNames, e.g. members Z, A, M become outputs A, M, Z.
            Params.Output.Sort((a, b) => a.Name.CompareTo(b.Name));

            Params.OnParametersChanged();
        }

        private Param_GenericObject GetGHParameter(string key)
        {
            Param_GenericObject param = new Param_GenericObject()
            {
                Name = key,
                NickName = key,
                MutableNickName = false,
                Access = GH_ParamAccess.tree
            };

            return param;
        }

        public List<string> GetPropertyNames(System.Collections.Generic.IEnumerable<IGH_Goo> objectGoos)
        {
            // Unwraps each goo by reading its public Value property through reflection; a null goo
            // gives a null object.
            var objects = objectGoos?.Select(o => o?.GetType().GetProperty("Value").GetValue(o)) ?? null;

            // Only the first non-null object decides the member list, so later objects of another
            // type add no names.
            var t = objects?.FirstOrDefault(o => o != null)?.GetType() ?? null;
            if (t == null)
                return null;

            var fields = GetPublicFields(t);
            var properties = GetPublicProperties(t);

            // Field and property names go into one sorted list, matching the order
            // UpdateOutputParams gives the outputs.
            var names = (fields.Select(f => f.Name).Concat(properties.Select(p => p.Name))).ToList() ?? new List<string>();
            names.Sort();
            return names;
        }

        public Dictionary<string, List<object>> GetProperties(IEnumerable<IGH_Goo> objectGoos)
        {
            // Returns a map from member name to a list of values, one per input object in input
            // order; null means the input was empty or an error or warning was raised.
            if (objectGoos == null || objectGoos.Count() == 0)
                return null;

            var objects = objectGoos.Select(o => o?.GetType().GetProperty("Value").GetValue(o));

            var mainType = objects.FirstOrDefault(o => o != null)?.GetType() ?? null;
            if (mainType == null)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "All of the objects in the input are null. No type could be determined.");
                return null;
            }

            Message = mainType.ToShortString();

            if (objects.Any(o => o == null))
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Some of the objects in the input are null.");

            Dictionary<string, List<object>> properties = new Dictionary<string, List<object>>();
            bool init = true;

            foreach (var o in objects)
            {
                // A null object reuses the first object's type, so its member names still match
                // and each member gets a null value, keeping the lists in step.
                var t = o?.GetType() ?? mainType;

                var fields = GetPublicFields(t);
                var props = GetPublicProperties(t);

                // A SortedDictionary yields keys in name order, so the first object registers its
                // members alphabetically.
                SortedDictionary<string, object> values = new SortedDictionary<string, object>();
                foreach (var f in fields)
                {
                    try
                    {
                        values[f.Name] = o != null ? f.GetValue(o) : null;
                    }
                    catch { }
                }
                // A property getter that throws records null instead of stopping the whole
                // expansion.
                foreach (var p in props)
                {
                    try
                    {
                        values[p.Name] = o != null ? p.GetValue(o) : null;
                    }
                    catch { values[p.Name] = null; }
                }

                foreach (var key in values.Keys)
                {
                    // The first object defines the keys; a later object with a member name outside
                    // that set aborts with an error.
                    if (init)
                    {
                        properties.Add(key, new List<object>());
                    }
                    else if (!properties.Keys.Contains(key))
                    {
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Input objects need to have the same type of properties to be listed together.");
                        return null;
                    }
                    properties[key].Add(values[key]);
                }

                init = false;
            }

            if (properties.Keys.Count() == 0)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "No properties found.");
                return null;
            }

            return properties;
        }

        public IEnumerable<FieldInfo> GetPublicFields(Type type)
        {
            // Grouping by name makes a member hidden with new in a derived type appear only once,
            // preferring the one declared on the type itself over inherited ones.
            return type.GetFields()
              .GroupBy(p => p.Name)
              .Select(g => g.OrderByDescending(p => p.DeclaringType == type).First())
              ;
        }
        public IEnumerable<PropertyInfo> GetPublicProperties(Type type)
        {
            // Indexers are dropped because they cannot be read without index arguments.
            return type.GetProperties()
              .Where(p => !p.GetIndexParameters().Any())
              .GroupBy(p => p.Name)
              .Select(g => g.OrderByDescending(p => p.DeclaringType == type).First())
              ;
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // Reads the input as a whole tree, addressed by its parameter name.
            if (!DA.GetDataTree(ParamInfos.ObjectToExpand.Name, out GH_Structure<IGH_Goo> objectGoos))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "No input value.");
                return;
            }
            if (objectGoos.DataCount == 0)
                return;

            var propertyNames = GetPropertyNames(objectGoos);
            if (propertyNames == null)
                return;

            var outputNames = Params.Output.Select(p => p.Name);
            // Outputs mismatch when their count differs or any output name is not a current
            // member; changing parameters is deferred to a solution scheduled 10 ms later.
            if (Params.Output.Count != propertyNames.Count || outputNames.Any(n => !propertyNames.Contains(n)))
            {
                OnPingDocument().ScheduleSolution(10, (d) =>
                {
                    UpdateOutputParams();
                    ExpireSolution(true);
                });//Update at the end of current solution. If in the middle, much instability...
                return;
            }

            var properties = GetProperties(objectGoos);
            if (properties == null)
                return;

            // Builds one path per input item by appending the item's index to its branch path,
            // e.g. branch {0} with two items and branch {1} with one give {0;0}, {0;1} and {1;0}.
            var pathIndices = objectGoos.Paths.SelectMany(path => Enumerable.Repeat(path, objectGoos.get_Branch(path).Count).Select((p, i) => p.Indices.Concat(new[] { i }))).ToList();

            foreach (var property in properties.Keys)
            {
                DataTree<object> dataTree = new DataTree<object>();

                for (int j = 0; j < properties[property].Count; j++)
                {
                    var data = properties[property][j];

                    // The values of item j go under item j's own path, so each output value can be
                    // traced back to its source object.
                    var path = pathIndices.ElementAtOrLast(j);

                    ToDataTree(data, ref dataTree, path);
                }

                // The output is found by member name, which is why the outputs must match the
                // property names before this step.
                DA.SetDataTree(Params.IndexOfOutputParam(property), dataTree);
            }
        }

        private void ToDataTree(object data, ref DataTree<object> Tree, IEnumerable<int> path, bool graftData = false)
        {
            // First, handle the case where our value is a one dimensional but 
            // not a 'null' thing. Just inject the value right into the tree.
            //
            // Note that we do not consider strings: they are IEnumerables as 
            // well and violate our assumptions here.

            System.Collections.IEnumerable valueAsEnumerable;
            // A non-string collection is walked item by item; a single value is wrapped in a
            // one-element array so both cases go through the same loop.
            if ((data is System.Collections.IEnumerable) && !(data is String))
            {
                valueAsEnumerable = (System.Collections.IEnumerable)data;
            }
            else
            {
                var Tlist = new Object[] { data };
                valueAsEnumerable = (System.Collections.IEnumerable)Tlist;
            }

            int treeIndex = 0; // index for the Data Tree Path index. Our Path indices always start w/ 0.
            int dataIndex = 0; // index for our data items. We always start with 0 on our native code side.
            var listPath = path.ToList();
            // With graftData, each plain item gets its own branch: the last path index is bumped
            // instead of the item index.
            if (graftData)
                listPath.Add(treeIndex);
            foreach (object item in valueAsEnumerable)
            {
                if (item is System.Collections.IEnumerable && !(item is String))
                {
                    // A nested enumerable goes into its own sub-branch under the current path,
                    // numbered by its position among the nested siblings.
                    ToDataTree(item, ref Tree, listPath.Concat(new[] { treeIndex }));
                    treeIndex++;
                    continue;
                }

                // Plain items go into the branch at listPath in order, e.g. a list [a, b] for path
                // {0;1} puts a and b at indices 0 and 1 of branch {0;1}.
                Tree.Insert(item, new Grasshopper.Kernel.Data.GH_Path(listPath.ToArray()), dataIndex);
                if (graftData)
                {
                    listPath[listPath.Count - 1]++;
                    continue;
                }
                dataIndex++;
            }
            return;
        }

        /// <summary>
        /// Insert and remove are refused on both sides, so users cannot add or delete parameters by
        /// hand.
        /// </summary>
        public bool CanInsertParameter(GH_ParameterSide side, int index) => false;

        public bool CanRemoveParameter(GH_ParameterSide side, int index) => false;

        public IGH_Param CreateParameter(GH_ParameterSide side, int index) => null;

        public bool DestroyParameter(GH_ParameterSide side, int index) => false;

        public void VariableParameterMaintenance() { }

        public override GH_Exposure Exposure => GH_Exposure.secondary;
        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Resources.IconExpandObjectProperties;
            }
        }
    }
}
