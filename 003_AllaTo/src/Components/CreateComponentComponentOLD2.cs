/*
 * Builds Tekla model components from a catalog item name inside Grasshopper, and reshapes its own
 * inputs to suit the item's type. RegisterInputParams creates three fixed inputs plus nine
 * optional ones. It registers each optional one briefly so it is set up, then removes it again.
 * GetSolverInput resolves the item; when the item's type differs from the one stored in
 * _previousComponentType, it adds and removes inputs through AddInput and RemoveInput, stores the
 * new type, schedules a fresh solve and returns nothing for the current one. On the next solve it
 * reads whichever inputs are present, groups secondary objects and points, and packs everything
 * into a type-specific solver input.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using AllaTo.Tools;
using System;
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using AllaTo.Catalog;
using static Tekla.Structures.Catalogs.ComponentItem;

namespace AllaTo.Components
{
    public class CreateComponentComponentOLD2 : CreateModelObjectComponent, IGH_VariableParameterComponent
    {
        #region Private fields
        /// <summary>
        /// The optional inputs are created once in RegisterInputParams and kept here, so
        /// GetSolverInput can add the same instances back or remove them whenever the item type
        /// changes.
        /// </summary>
        private IGH_Param _mainPartParam;
        private IGH_Param _secondaryPartParam;
        private IGH_Param _secondaryPartsParam;
        private Param_Point _inputPointParam;
        private Param_Point _input2PointsParam;
        private Param_Point _inputNPointsParam;
        private Param_Geometry _inputPointOrLineParam;
        private IGH_Param _pluginInputParam;
        private IGH_Param _positionParam;

        /// <summary>
        /// The item type the current input layout was built for. It starts at the enum's default
        /// value, so an item whose type equals that default does not trigger a reshape on the first
        /// solve.
        /// </summary>
        private ComponentTypeEnum _previousComponentType;
        #endregion

        #region Constructors
        public CreateComponentComponentOLD2() : base(ParamInfos.CreateComponentComponent)
        {
            // The empty-input deletion option is switched off and hidden from the user, while
            // deletion on input modification is on and stays visible.
            DeleteIfInputIsEmpty = false;
            DeleteIfInputIsEmptyVisible = false;

            //Overwrite inputs
            DeleteOnInputModifications = true;
            DeleteOnInputModificationsVisible = true;
        }
        #endregion

        #region Overrides
        /// <summary>
        /// Only the item name, attribute files and attributes stay registered after this runs; the
        /// nine optional inputs end up created but unregistered until GetSolverInput adds the ones
        /// the item type needs.
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Primary inputs
            pManager.AddParameter(new Param_String
            {
                Name = ParamInfos.ComponentItem.Name,
                NickName = ParamInfos.ComponentItem.NickName,
                Description = ParamInfos.ComponentItem.Description,
                Access = GH_ParamAccess.item
            });

            // Attribute files and attributes are lists and optional, so an item name alone is
            // enough to solve.
            pManager.AddTextParameter(ParamInfos.AttributeFile.Name, ParamInfos.AttributeFile.NickName, ParamInfos.AttributeFile.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddTextParameter(ParamInfos.ComponentAttributes.Name, ParamInfos.ComponentAttributes.NickName, ParamInfos.ComponentAttributes.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;

            // Secondary inputs
            _positionParam = new Param_GenericObject()
            {
                Name = ParamInfos.Position.Name,
                NickName = ParamInfos.Position.NickName,
                Description = ParamInfos.Position.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Graft
            };
            // Graft mapping puts each incoming item on its own branch before list access reads it;
            // the tree-access inputs (SecondaryParts, Input2Points, InputNPoints) keep their
            // incoming structure instead.
            _mainPartParam = new Param_GenericObject()
            {
                Name = ParamInfos.MainPart.Name,
                NickName = ParamInfos.MainPart.NickName,
                Description = ParamInfos.MainPart.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Graft
            };
            _secondaryPartParam = new Param_GenericObject()
            {
                Name = ParamInfos.SecondaryPart.Name,
                NickName = ParamInfos.SecondaryPart.NickName,
                Description = ParamInfos.SecondaryPart.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Graft
            };
            _secondaryPartsParam = new Param_GenericObject()
            {
                Name = ParamInfos.SecondaryParts.Name,
                NickName = ParamInfos.SecondaryParts.NickName,
                Description = ParamInfos.SecondaryParts.Description,
                Access = GH_ParamAccess.tree,
                Optional = true
            };
            _inputPointParam = new Param_Point()
            {
                Name = ParamInfos.InputPoint.Name,
                NickName = ParamInfos.InputPoint.NickName,
                Description = ParamInfos.InputPoint.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Graft
            };
            _input2PointsParam = new Param_Point()
            {
                Name = ParamInfos.Input2Points.Name,
                NickName = ParamInfos.Input2Points.NickName,
                Description = ParamInfos.Input2Points.Description,
                Access = GH_ParamAccess.tree,
                Optional = true
            };
            _inputNPointsParam = new Param_Point()
            {
                Name = ParamInfos.InputNPoints.Name,
                NickName = ParamInfos.InputNPoints.NickName,
                Description = ParamInfos.InputNPoints.Description,
                Access = GH_ParamAccess.tree,
                Optional = true
            };
            _inputPointOrLineParam = new Param_Geometry()
            {
                Name = ParamInfos.InputPointOrLine.Name,
                NickName = ParamInfos.InputPointOrLine.NickName,
                Description = ParamInfos.InputPointOrLine.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Graft
            };

            _pluginInputParam = new Param_GenericObject()
            {
                Name = ParamInfos.PluginInput.Name,
                NickName = ParamInfos.PluginInput.NickName,
                Description = ParamInfos.PluginInput.Description,
                Access = GH_ParamAccess.list,
                Optional = true
            };

            // Register inputs (store and remove)
            RegisterVariableParameter(_positionParam, ParamInfos.Position);
            // Each call registers, hooks the nickname handler and unregisters again, so the
            // component starts with no optional inputs visible.
            RegisterVariableParameter(_mainPartParam, ParamInfos.MainPart);
            RegisterVariableParameter(_secondaryPartParam, ParamInfos.SecondaryPart);
            RegisterVariableParameter(_secondaryPartsParam, ParamInfos.SecondaryParts);
            RegisterVariableParameter(_inputPointParam, ParamInfos.InputPoint);
            RegisterVariableParameter(_input2PointsParam, ParamInfos.Input2Points);
            RegisterVariableParameter(_inputNPointsParam, ParamInfos.InputNPoints);
            RegisterVariableParameter(_inputPointOrLineParam, ParamInfos.InputPointOrLine);
            RegisterVariableParameter(_pluginInputParam, ParamInfos.PluginInput);
            // Listeners are told the input list changed after the last removal, not once per
            // parameter.
            Params.OnParametersChanged();

            base.RegisterInputParams(pManager);
        }
        /// <summary>
        /// Registering first lets Grasshopper attach the parameter to this component; it is then
        /// removed by looking it up by name, because the instance in Params.Input is the one that
        /// must be unregistered.
        /// </summary>
        private void RegisterVariableParameter(IGH_Param param, GH_InstanceDescription description)
        {
            Params.RegisterInputParam(param);
            RegisterFullNameChangeEvent(description);
            Params.UnregisterInputParameter(Params.Input[Params.IndexOfInputParam(description.Name)]);
        }
        private void RegisterFullNameChangeEvent(GH_InstanceDescription paramDescription)
        {
            // If the full names setting is changed while this component is on the canvas
            // the variable parameter will be registered after the change. The changed
            // event should thus take care of updating this variable parameter's nickname
            CentralSettings.CanvasFullNamesChanged += () =>
            {
                // Removed parameters are skipped because the lookup returns a negative index;
                // AddInput sets their nickname when they return.
                if (Params.IndexOfInputParam(paramDescription.Name) >= 0)
                {
                    // With full names switched on the nickname becomes the description's Name,
                    // otherwise its short NickName; AddInput applies the same rule.
                    Params.Input[Params.IndexOfInputParam(paramDescription.Name)].NickName = CentralSettings.CanvasFullNames ? paramDescription.Name : paramDescription.NickName;
                }
            };
        }
        /// <summary>
        /// The single output is the generic model object output described by
        /// ParamInfos.TeklaComponent; the base class may add more after it.
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterGenericModelObjectOutputParam(pManager, ParamInfos.TeklaComponent);

            base.RegisterOutputParams(pManager);
        }

        #region Variable parameter interface
        /// <summary>
        /// All four interface methods refuse changes, so the user cannot add or remove inputs from
        /// the canvas; only GetSolverInput changes the input list.
        /// </summary>
        public bool CanInsertParameter(GH_ParameterSide side, int index)
        {
            return false;
        }
        public bool CanRemoveParameter(GH_ParameterSide side, int index)
        {
            return false;
        }
        public IGH_Param CreateParameter(GH_ParameterSide side, int index)
        {
            return null;
        }
        public bool DestroyParameter(GH_ParameterSide side, int index)
        {
            return false;
        }
        public void VariableParameterMaintenance()
        {
            // No need to implement this, because _all_ possible parameters are registered statically
        }
        #endregion

        /// <summary>
        /// Returns null whenever no solve should happen this time: missing item name, unsupported
        /// type, attribute parse failure, or an input reshape that schedules a new solve. Otherwise
        /// it returns one SolverInputs holding a single type-specific solver input.
        /// </summary>
        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            SolverInputs input = new SolverInputs(false, false);
            IBaseComponentSolverInput solverInput = null;

            //------ Primary inputs ------
            string itemName = null;
            // Without an item name nothing can be resolved, so the solve stops here.
            if (!(DA.GetData(ParamInfos.ComponentItem.Name, ref itemName)))
            {
                input.EmptyInputs = true;
                return null;
            }

            // The item's Type picks both the solver input class and the set of optional inputs
            // shown.
            ComponentItem item = ComponentHelper.GetComponentItem(itemName);

            switch (item.Type)
            {
                case ComponentTypeEnum.COMPONENT:
                    solverInput = new ComponentSolverInput();

                    // Example: the item changes from a COMPONENT to a CONNECTION, so the first
                    // solve swaps PluginInput for MainPart, SecondaryPart and SecondaryParts and
                    // returns null. The scheduled solve then finds matching types and continues
                    // past the switch. When ExternalTrigger is set, the layout is left as it is
                    // and the solve continues.
                    if (_previousComponentType != item.Type && !ExternalTrigger)
                    {
                        // A COMPONENT item keeps only PluginInput among the optional inputs.
                        RemoveInput(_mainPartParam, ParamInfos.MainPart);
                        RemoveInput(_secondaryPartParam, ParamInfos.SecondaryPart);
                        RemoveInput(_secondaryPartsParam, ParamInfos.SecondaryParts);
                        RemoveInput(_inputPointParam, ParamInfos.InputPoint);
                        RemoveInput(_input2PointsParam, ParamInfos.Input2Points);
                        RemoveInput(_inputNPointsParam, ParamInfos.InputNPoints);
                        RemoveInput(_inputPointOrLineParam, ParamInfos.InputPointOrLine);
                        AddInput(_pluginInputParam, ParamInfos.PluginInput);
                        RemoveInput(_positionParam, ParamInfos.Position);

                        Params.OnParametersChanged();
                        _previousComponentType = item.Type;
                        // Expiring with recompute runs the component again against the new input
                        // layout; returning null stops this pass, which was run against the old
                        // one.
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                case ComponentTypeEnum.CONNECTION:
                    solverInput = new ConnectionSolverInput();

                    if (_previousComponentType != item.Type && !ExternalTrigger)
                    {
                        // A CONNECTION item shows the main part, the single secondary part and the
                        // secondary parts tree.
                        AddInput(_mainPartParam, ParamInfos.MainPart);
                        AddInput(_secondaryPartParam, ParamInfos.SecondaryPart);
                        AddInput(_secondaryPartsParam, ParamInfos.SecondaryParts);
                        RemoveInput(_inputPointParam, ParamInfos.InputPoint);
                        RemoveInput(_input2PointsParam, ParamInfos.Input2Points);
                        RemoveInput(_inputNPointsParam, ParamInfos.InputNPoints);
                        RemoveInput(_inputPointOrLineParam, ParamInfos.InputPointOrLine);
                        RemoveInput(_pluginInputParam, ParamInfos.PluginInput);
                        RemoveInput(_positionParam, ParamInfos.Position);

                        Params.OnParametersChanged();
                        _previousComponentType = item.Type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                case ComponentTypeEnum.CUSTOM_PART:
                    solverInput = new CustomPartSolverInput();

                    if (_previousComponentType != item.Type && !ExternalTrigger)
                    {
                        // A CUSTOM_PART item shows only the point-or-line input and Position.
                        RemoveInput(_mainPartParam, ParamInfos.MainPart);
                        RemoveInput(_secondaryPartParam, ParamInfos.SecondaryPart);
                        RemoveInput(_secondaryPartsParam, ParamInfos.SecondaryParts);
                        RemoveInput(_inputPointParam, ParamInfos.InputPoint);
                        RemoveInput(_input2PointsParam, ParamInfos.Input2Points);
                        RemoveInput(_inputNPointsParam, ParamInfos.InputNPoints);
                        AddInput(_inputPointOrLineParam, ParamInfos.InputPointOrLine);
                        RemoveInput(_pluginInputParam, ParamInfos.PluginInput);
                        AddInput(_positionParam, ParamInfos.Position);

                        Params.OnParametersChanged();
                        _previousComponentType = item.Type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                case ComponentTypeEnum.DETAIL:
                    solverInput = new DetailSolverInput();

                    if (_previousComponentType != item.Type && !ExternalTrigger)
                    {
                        // A DETAIL item shows the main part and a single input point.
                        AddInput(_mainPartParam, ParamInfos.MainPart);
                        RemoveInput(_secondaryPartParam, ParamInfos.SecondaryPart);
                        RemoveInput(_secondaryPartsParam, ParamInfos.SecondaryParts);
                        AddInput(_inputPointParam, ParamInfos.InputPoint);
                        RemoveInput(_input2PointsParam, ParamInfos.Input2Points);
                        RemoveInput(_inputNPointsParam, ParamInfos.InputNPoints);
                        RemoveInput(_inputPointOrLineParam, ParamInfos.InputPointOrLine);
                        RemoveInput(_pluginInputParam, ParamInfos.PluginInput);
                        RemoveInput(_positionParam, ParamInfos.Position);

                        Params.OnParametersChanged();
                        _previousComponentType = item.Type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                case ComponentTypeEnum.SEAM:
                    solverInput = new SeamSolverInput();

                    if (_previousComponentType != item.Type && !ExternalTrigger)
                    {
                        // A SEAM item shows the main and secondary parts plus the two-point and
                        // N-point trees.
                        AddInput(_mainPartParam, ParamInfos.MainPart);
                        AddInput(_secondaryPartParam, ParamInfos.SecondaryPart);
                        AddInput(_secondaryPartsParam, ParamInfos.SecondaryParts);
                        RemoveInput(_inputPointParam, ParamInfos.InputPoint);
                        AddInput(_input2PointsParam, ParamInfos.Input2Points);
                        AddInput(_inputNPointsParam, ParamInfos.InputNPoints);
                        RemoveInput(_inputPointOrLineParam, ParamInfos.InputPointOrLine);
                        RemoveInput(_pluginInputParam, ParamInfos.PluginInput);
                        RemoveInput(_positionParam, ParamInfos.Position);

                        Params.OnParametersChanged();
                        _previousComponentType = item.Type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                default:
                    // Any other type is reported as an error and no solver input is built.
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "ComponentItem type not supported: " + item.Type.ToString());
                    return null;
            }

            var attributeFiles = new List<string>();
            // Attribute files are optional, so no data simply leaves the list empty.
            DA.GetDataList(ParamInfos.AttributeFile.Name, attributeFiles);

            var attributes = new List<Attributes>();
            var attributesStr = new List<string>();
            // Each string becomes one Attributes set. If any string fails to parse, the whole
            // solve stops with an error and the BadInputs flag set.
            if (DA.GetDataList(ParamInfos.ComponentAttributes.Name, attributesStr))
            {
                try
                {
                    foreach (string at in attributesStr)
                        attributes.Add(Attributes.Parse(at, true));
                }
                catch (Exception e)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Attributes parsing error: " + e.Message);
                    input.BadInputs = true;
                    return null;
                }
            }
            //------ Secondary inputs ------
            var positions = new List<Position>();
            var positionObjects = new List<IGH_Goo>();
            // Position is read only while its input is registered, because the current item type
            // decides whether it exists.
            if (Params.IndexOfInputParam(ParamInfos.Position.Name) >= 0 && DA.GetDataList(ParamInfos.Position.Name, positionObjects))
            {
                // Each item is cast through PositionGoo and cloned. Null items stay as null
                // entries, so positions keep the same indexes as the incoming list.
                positions = positionObjects.Select(g =>
                    {
                        if (g != null)
                        {
                            var p = new Types.PositionGoo();
                            p.CastFrom(g);
                            return ((Position)p.Value).Clone();
                        }
                        return null;
                    }).ToList();
            }

            var mainObjectsParam = new List<GH_Goo<ModelObject>>();
            // Every optional read below is guarded the same way. Absent inputs leave their list
            // empty or their tree null.
            if (Params.IndexOfInputParam(ParamInfos.MainPart.Name) >= 0)
                DA.GetDataList(ParamInfos.MainPart.Name, mainObjectsParam);

            // If there are multiple branches, nest each secondaryobject branch elemen
            // In other words: If there is only one branch, all secondary elements
            // will be attached to each main element
            var secondaryObjectsParam = new List<GH_Goo<ModelObject>>();
            if (Params.IndexOfInputParam(ParamInfos.SecondaryPart.Name) >= 0)
                DA.GetDataList(ParamInfos.SecondaryPart.Name, secondaryObjectsParam);

            GH_Structure<IGH_Goo> secondaryObjectsTree = null;
            if (Params.IndexOfInputParam(ParamInfos.SecondaryParts.Name) >= 0)
                DA.GetDataTree(ParamInfos.SecondaryParts.Name, out secondaryObjectsTree);

            var inputPointsParam = new List<GH_Point>();
            if (Params.IndexOfInputParam(ParamInfos.InputPoint.Name) >= 0)
                DA.GetDataList(ParamInfos.InputPoint.Name, inputPointsParam);

            GH_Structure<GH_Point> input2PointsTree = null;
            if (Params.IndexOfInputParam(ParamInfos.Input2Points.Name) >= 0)
                DA.GetDataTree(ParamInfos.Input2Points.Name, out input2PointsTree);

            GH_Structure<GH_Point> inputNPointsTree = null;
            if (Params.IndexOfInputParam(ParamInfos.InputNPoints.Name) >= 0)
                DA.GetDataTree(ParamInfos.InputNPoints.Name, out inputNPointsTree);

            var inputPointsOrLinesParam = new List<IGH_GeometricGoo>();
            if (Params.IndexOfInputParam(ParamInfos.InputPointOrLine.Name) >= 0)
                DA.GetDataList(ParamInfos.InputPointOrLine.Name, inputPointsOrLinesParam);

            var pluginInputsParam = new List<GH_Goo<ComponentInput>>();
            if (Params.IndexOfInputParam(ParamInfos.PluginInput.Name) >= 0)
                DA.GetDataList(ParamInfos.PluginInput.Name, pluginInputsParam);

            // Main objects keep input order; secondary objects and point groups are built
            // alongside them below.
            var mainObjects = mainObjectsParam.Select(b => b.Value).ToList();

            // Stays null when neither secondary input delivers data.
            List<List<ModelObject>> secondaryObjectGroups = null;
            // The single-part list wins, with each part in its own group. Otherwise the tree is
            // used: with one branch {A,B} and main parts {M1,M2}, the groups become [[A],[B]], one
            // per main part. With one branch and one main part, or with several branches, each
            // branch is a group, e.g. [[A,B]].
            if (secondaryObjectsParam.Any())
                secondaryObjectGroups = secondaryObjectsParam.Select(o => new List<ModelObject> { o.Value }).ToList();
            else if (secondaryObjectsTree != null)
                if(secondaryObjectsTree.Branches.Count == 1 && mainObjects.Count > 1)
                    secondaryObjectGroups = secondaryObjectsTree.Branches[0].Select(o => new List<ModelObject> { ((GH_Goo<ModelObject>)o).Value }).ToList();
                else
                    secondaryObjectGroups = secondaryObjectsTree.Branches.Select(b => b.Select(o => ((GH_Goo<ModelObject>)o).Value).ToList()).ToList();

            // Only the first input with data supplies the groups, checked in this order: points or
            // lines, single points, the two-point tree (only if it holds data), then the N-point
            // tree. The N-point tree is split like the secondary tree: one branch with more than
            // one main object gives one-point groups; otherwise each branch is a group.
            List<List<Point>> pointGroups = null;
            // Each geometry gives one group of its two endpoints converted to Tekla points.
            if (inputPointsOrLinesParam.Any())
            {
                // Input point or lines, NOT point lists
                pointGroups = GeometryRhino2Tekla.GetCurveEndpoints(inputPointsOrLinesParam).Select(t => new[] { t.Item1, t.Item2 }.ToList()).ToList(); foreach (List<Point> pg in pointGroups)
                {
                    // If we are given a line (single point pair) and the component needs two points ("curve") then add an artificial upward second point to create a _line_ (else this will create a point component instead of a plate)
                    if (pg[1] == null || pg[1] == pg[0])
                    {
                        // Example: a missing or repeated endpoint at (5,5,0) becomes a second
                        // point at (5,5,1000), a copy of the first with Z raised by 1000, so the
                        // group is always a pair of distinct points.
                        Tekla.Structures.Geometry3d.Point upperPoint = new Tekla.Structures.Geometry3d.Point(pg[0]);
                        upperPoint.Z += 1000;
                        pg[1] = upperPoint;
                    }
                }
            }
            else if (inputPointsParam.Any())
            {
                // Input point or lines, NOT point lists
                pointGroups = inputPointsParam.Select(p => new List<Point> { GeometryHelper.GetTeklaPoint(p.Value) }).ToList();
            }
            else if (input2PointsTree != null && input2PointsTree.DataCount > 0)
            {
                // Input point or lines, NOT point lists
                pointGroups = input2PointsTree.Branches.Select(b => b.Select(p => GeometryHelper.GetTeklaPoint(p.Value)).ToList()).ToList();
                // Each branch of the two-point tree is one group; a branch with a single point
                // gets the same raised second point appended.
                foreach (List<Point> pg in pointGroups)
                {
                    // If we are given a line (single point pair) and the component needs two points ("curve") then add an artificial upward second point to create a _line_ (else this will create a point component instead of a plate)
                    if (pg.Count == 1)
                    {
                        Tekla.Structures.Geometry3d.Point upperPoint = new Tekla.Structures.Geometry3d.Point(pg[0]);
                        upperPoint.Z += 1000;
                        pg.Add(upperPoint);
                    }
                }
            }
            else if (inputNPointsTree != null)
            {
                // If there are multiple branches, nest each secondaryobject branch elemen
                // In other words: If there is only one branch, all secondary elements
                // will be attached to each main element
                if(inputNPointsTree.Branches.Count == 1 && mainObjects.Count > 1)
                    pointGroups = inputNPointsTree.Branches[0].Select(p => new List<Point>()  { GeometryHelper.GetTeklaPoint(p.Value) }).ToList();
                else
                    pointGroups = inputNPointsTree.Branches.Select(b => b.Select(p => GeometryHelper.GetTeklaPoint(p.Value)).ToList()).ToList();
            }

            // Plugin inputs pass through as their wrapped values, in input order.
            var componentInputs = pluginInputsParam.Select(b => b.Value).ToList();

            //----------------------------

            if (solverInput != null)
            {
                // The solver input always carries exactly one item, the one resolved from the
                // name.
                solverInput.Items = new List<ComponentItem> { item };
                solverInput.AttributeFiles = attributeFiles;
                solverInput.Attributes = attributes;
                solverInput.Positions = positions;
                solverInput.MainObjects = mainObjects;
                solverInput.SecondaryObjectGroups = secondaryObjectGroups;
                solverInput.PointGroups = pointGroups;
                solverInput.ComponentInputs = componentInputs;

                input.Add(solverInput);

                // Example: three attribute strings and a solver input whose Count is 2 give this
                // warning. Nothing is dropped here; the lists are handed on as they are.
                if (solverInput.Count > 0 && attributes.Count > solverInput.Count)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "There are more sets of component input attributes than there are components to be created.\n    If all the input attributes should apply to the same component, they must be in the same text string, separated by newlines (i.e attributes should be grouped as multiline data, NOT as lists).");
                }
            }

            // The returned input carries the single solver input added above.
            return input;
        }

        // Sets/removes variable parameters
        private void AddInput(IGH_Param param, GH_InstanceDescription description)
        {
            // Adding is skipped when an input with that name is already registered, so repeated
            // reshapes never duplicate it. The nickname follows the same full-names rule as the
            // canvas-setting handler.
            if (Params.IndexOfInputParam(description.Name) < 0)
            {
                Params.RegisterInputParam(param);
                param.NickName = CentralSettings.CanvasFullNames ? description.Name : description.NickName;
            }
        }
        private void RemoveInput(IGH_Param param, GH_InstanceDescription description)
        {
            // The registered instance is found by name, and any exception from the lookup or the
            // unregister is discarded, so one removal cannot stop the rest of the reshape.
            if (Params.IndexOfInputParam(description.Name) >= 0)
            {
                try
                {
                    IGH_Param paramInstance = Params.Input[Params.IndexOfInputParam(description.Name)];
                    Params.UnregisterInputParameter(paramInstance);
                }
                catch { }
            }
        }
        #endregion

        #region Properties
        public override GH_Exposure Exposure
        {
            // Hidden exposure keeps the component off the toolbar, but it remains a registered
            // component type.
            get { return GH_Exposure.hidden; }
        }
        protected override System.Drawing.Bitmap Icon
        {
            get
            {
                return Properties.Resources.Component;
            }
        }
        #endregion
    }
}
