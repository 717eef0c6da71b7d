/*
 * Builds the inputs for a Grasshopper component that creates Tekla components from a list of
 * component names, and reshapes its own input parameters to suit the kind of component named.
 * RegisterInputParams creates three fixed inputs and nine optional parameter objects. Each
 * optional one is registered and then unregistered at once, so it survives only in a field until
 * GetSolverInput adds it back. On each solve, GetSolverInput resolves the names to catalog items
 * and requires them all to share one type. If the type differs from _previousComponentType, it
 * swaps the visible inputs, records the type, re-expires the solution and returns null. Otherwise
 * it gathers parts, points, positions and attributes into one solver input.
 */
using Grasshopper;
using Grasshopper.GUI;
using Grasshopper.GUI.Canvas;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using AllaTo.Catalog;
using AllaTo.Tools;
using AllaTo.Types;
using Rhino;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Dialog.UIControls;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using Point = Tekla.Structures.Geometry3d.Point;
using Position = Tekla.Structures.Model.Position;

namespace AllaTo.Components
{
    /// <summary>
    /// Abstract base for the component-creation node. The nine parameter fields below are the same
    /// instances that AddInput and RemoveInput put on and take off the component as the component
    /// type changes.
    /// </summary>
    public abstract class CreateComponentComponentNamedAttributeInputs : CreateModelObjectComponent
    {
        /// <summary>
        /// Fixed-string input whose choices are rebuilt on every solve by RefreshPresetNames.
        /// </summary>
        private Param_FixedString _attributeFileParam;
        /// <summary>
        /// Optional inputs kept here even while they are not registered. AddInput registers these
        /// exact objects again instead of making new ones.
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
        /// Type used to lay out the current inputs. It starts at the enum's default value, and the
        /// layout is rebuilt only when a solve sees a different type.
        /// </summary>
        private ComponentItem.ComponentTypeEnum _previousComponentType;

        public CreateComponentComponentNamedAttributeInputs()
            : base(ParamInfos.CreateComponentComponent)
        {
            DeleteIfInputIsEmpty = false;
            DeleteIfInputIsEmptyVisible = false;
            DeleteOnInputModifications = true;
            DeleteOnInputModificationsVisible = true;
        }

        /// <summary>
        /// Registers the names list, attribute files and attribute strings first, so they hold
        /// input indices 0 to 2. It then builds the nine optional parameters, registering and
        /// unregistering each one, and lets the base class append its own inputs last.
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // The names list is the only required input; an empty list stops the solve in
            // GetSolverInput.
            var param = new Param_String
            {
                Name = ParamInfos.ComponentItem.Name,
                NickName = ParamInfos.ComponentItem.NickName,
                Description = ParamInfos.ComponentItem.Description,
                Access = GH_ParamAccess.list
            };
            pManager.AddParameter(param);

            _attributeFileParam = new Param_FixedString(ParamInfos.AttributeFile, GH_ParamAccess.list);
            pManager.AddParameter(_attributeFileParam);
            // Optional is set through the last index because this is the parameter just added.
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddTextParameter(ParamInfos.ComponentAttributes.Name, ParamInfos.ComponentAttributes.NickName,
                ParamInfos.ComponentAttributes.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;

            // The list-access optional inputs use Flatten mapping, so a tree arriving at them is
            // read as one flat list. The tree-access ones keep their branches, because each branch
            // becomes one group.
            _positionParam = new Param_GenericObject
            {
                Name = ParamInfos.Position.Name,
                NickName = ParamInfos.Position.NickName,
                Description = ParamInfos.Position.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Flatten
            };
            _mainPartParam = new Param_GenericObject
            {
                Name = ParamInfos.MainPart.Name,
                NickName = ParamInfos.MainPart.NickName,
                Description = ParamInfos.MainPart.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Flatten
            };
            _secondaryPartParam = new Param_GenericObject
            {
                Name = ParamInfos.SecondaryPart.Name,
                NickName = ParamInfos.SecondaryPart.NickName,
                Description = ParamInfos.SecondaryPart.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Flatten
            };
            // Tree access: each branch is read as one group of secondary parts, unless the
            // one-branch rule in GetSolverInput splits it.
            _secondaryPartsParam = new Param_GenericObject
            {
                Name = ParamInfos.SecondaryParts.Name,
                NickName = ParamInfos.SecondaryParts.NickName,
                Description = ParamInfos.SecondaryParts.Description,
                Access = GH_ParamAccess.tree,
                Optional = true
            };
            _inputPointParam = new Param_Point
            {
                Name = ParamInfos.InputPoint.Name,
                NickName = ParamInfos.InputPoint.NickName,
                Description = ParamInfos.InputPoint.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Flatten
            };
            // Tree access: each branch is meant as one point pair. A branch holding a single point
            // gets a second point added 1000 above it in Z.
            _input2PointsParam = new Param_Point()
            {
                Name = ParamInfos.Input2Points.Name,
                NickName = ParamInfos.Input2Points.NickName,
                Description = ParamInfos.Input2Points.Description,
                Access = GH_ParamAccess.tree,
                Optional = true,
            };
            _inputNPointsParam = new Param_Point
            {
                Name = ParamInfos.InputNPoints.Name,
                NickName = ParamInfos.InputNPoints.NickName,
                Description = ParamInfos.InputNPoints.Description,
                Access = GH_ParamAccess.tree,
                Optional = true
            };
            _inputPointOrLineParam = new Param_Geometry
            {
                Name = ParamInfos.InputPointOrLine.Name,
                NickName = ParamInfos.InputPointOrLine.NickName,
                Description = ParamInfos.InputPointOrLine.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Flatten
            };
            _pluginInputParam = new Param_GenericObject
            {
                Name = ParamInfos.PluginInput.Name,
                NickName = ParamInfos.PluginInput.NickName,
                Description = ParamInfos.PluginInput.Description,
                Access = GH_ParamAccess.list,
                Optional = true
            };

            // After these calls none of the nine parameters is on the component, but each has a
            // full-name change handler subscribed.
            RegisterVariableParameter(_positionParam, ParamInfos.Position);

            RegisterVariableParameter(_mainPartParam, ParamInfos.MainPart);

            RegisterVariableParameter(_secondaryPartParam, ParamInfos.SecondaryPart);

            RegisterVariableParameter(_secondaryPartsParam, ParamInfos.SecondaryParts);

            RegisterVariableParameter(_inputPointParam, ParamInfos.InputPoint);

            RegisterVariableParameter(_input2PointsParam, ParamInfos.Input2Points);

            RegisterVariableParameter(_inputNPointsParam, ParamInfos.InputNPoints);

            RegisterVariableParameter(_inputPointOrLineParam, ParamInfos.InputPointOrLine);

            RegisterVariableParameter(_pluginInputParam, ParamInfos.PluginInput);

            // Raised once after the whole register and unregister sequence so the component picks
            // up the final parameter list.
            Params.OnParametersChanged();

            base.RegisterInputParams(pManager);
        }

        /// <summary>
        /// Registers the parameter only long enough to subscribe its nickname handler, then
        /// unregisters whatever input is found under the description's Name.
        /// </summary>
        private void RegisterVariableParameter(IGH_Param param, GH_InstanceDescription description)
        {
            Params.RegisterInputParam(param);

            RegisterFullNameChangeEvent(description);

            Params.UnregisterInputParameter(Params.Input[Params.IndexOfInputParam(description.Name)]);
        }

        /// <summary>
        /// Subscribes to the global full-names setting. The handler looks the parameter up by Name
        /// each time, so it acts only while that parameter is registered, and it switches NickName
        /// between the full name and the short name.
        /// </summary>
        private void RegisterFullNameChangeEvent(GH_InstanceDescription paramDescription)
        {
            Grasshopper.CentralSettings.CanvasFullNamesChanged += delegate
            {
                if(Params.IndexOfInputParam(paramDescription.Name) >= 0)
                    Params.Input[Params.IndexOfInputParam(paramDescription.Name)].NickName = Grasshopper.CentralSettings.CanvasFullNames ? paramDescription.Name : paramDescription.NickName;
            };
        }

        /// <summary>
        /// Always clears the choices first. With a null or blank extension the list stays empty.
        /// Otherwise it lists the files with that extension across the standard property file
        /// directories. Any exception is caught, so a failure leaves the list as it stood at that
        /// moment.
        /// </summary>
        private void RefreshPresetNames(string extension)
        {
            try
            {
                _attributeFileParam.ClearFixedStrings();
                if (!string.IsNullOrWhiteSpace(extension))
                {
                    var files = EnvironmentFiles.GetMultiDirectoryFileList(EnvironmentFiles.GetStandardPropertyFileDirectories(), extension);
                    _attributeFileParam.AddFixedStrings(files);
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// One generic output for the created Tekla components, followed by the base class outputs.
        /// </summary>
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterGenericModelObjectOutputParam(pManager, ParamInfos.TeklaComponent);

            base.RegisterOutputParams(pManager);
        }

        /// <summary>
        /// Returns null whenever it cannot or should not solve yet: no names, blank names, mixed or
        /// unsupported types, a failure parsing attributes, or an input layout that was just
        /// rebuilt. Otherwise it returns one solver input of the class matching the component type.
        /// </summary>
        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            var solverInputs = new SolverInputs(false, false);
            IBaseComponentSolverInput solverInput = null;

            var names = new List<string>();

            // No names connected: the inputs are flagged as empty and nothing is created.
            if (!DA.GetDataList(ParamInfos.ComponentItem.Name, names))
            {
                solverInputs.EmptyInputs = true;
                return null;
            }

            if (names.Any(n => string.IsNullOrWhiteSpace(n)))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "One or more of the component input names are empty");
                solverInputs.BadInputs = true;
                return null;
            }

            // One catalog item per name, in input order, duplicates included.
            var items = names.Select(n => ComponentHelper.GetComponentItem(n)).ToList();

            // Preset choices are offered only when every name is the same. ["A","A"] uses the
            // attribute file extension of item A, while ["A","B"] clears the list even if both
            // items share an extension.
            if (names.Distinct().Count() > 1)
            {
                RefreshPresetNames(null);
            }
            else
            {
                RefreshPresetNames(items.First().AttributeFileExtension);
            }

            // All items must be of one type because a single solver input and a single input
            // layout serve them all.
            var types = items.Select(i => i.Type).Distinct();

            if (types.Count() > 1)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Multiple component types among the connected component names (" + string.Join(", ", types) + "), only one type is allowed");
                solverInputs.BadInputs = true;
                return null;
            }
            var type = types.First();

            // Each case picks its solver input class. On a type change, unless ExternalTrigger is
            // set, it adds only the inputs that type uses and removes the rest. AddInput and
            // RemoveInput ignore inputs that are already present or already absent. It then
            // records the type and calls ExpireSolution(true), returning null so the next solve
            // reads the new inputs.
            switch (type)
            {
                // Element components take only the plugin input list.
                case ComponentItem.ComponentTypeEnum.ElementComponent:
                    solverInput = new ComponentSolverInput();
                    if (_previousComponentType != type && !ExternalTrigger)
                    {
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
                        // Recorded before expiring, so the re-solve passes this branch and goes on
                        // to gather data.
                        _previousComponentType = type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                // Connection components take a main part, plus secondary parts either as a flat
                // list or as a tree.
                case ComponentItem.ComponentTypeEnum.ConnectionComponent:
                    solverInput = new ConnectionSolverInput();
                    if (_previousComponentType != type && !ExternalTrigger)
                    {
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
                        _previousComponentType = type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                // Custom components take points or lines and positions.
                case ComponentItem.ComponentTypeEnum.CustomComponent:
                    solverInput = new CustomPartSolverInput();
                    if (_previousComponentType != type && !ExternalTrigger)
                    {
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
                        _previousComponentType = type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                // Detail components take a main part and single input points.
                case ComponentItem.ComponentTypeEnum.DetailComponent:
                    solverInput = new DetailSolverInput();
                    if (_previousComponentType != type && !ExternalTrigger)
                    {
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
                        _previousComponentType = type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                // Seam components take main and secondary parts, plus points as a two-point tree
                // or as an N-point tree.
                case ComponentItem.ComponentTypeEnum.SeamComponent:
                    solverInput = new SeamSolverInput();
                    if (_previousComponentType != type && !ExternalTrigger)
                    {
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
                        _previousComponentType = type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                // Unsupported type: an error message is added and no input layout change is made.
                default:
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "ComponentItem type not supported: " + type);
                    return null;
            }

            // Attribute file names are optional, and the list stays empty when nothing is
            // connected.
            var attributeFileNames = new List<string>();
            DA.GetDataList(ParamInfos.AttributeFile.Name, attributeFileNames);

            var componentAttributes = new List<Attributes>();
            var componentAttributeStrings = new List<string>();
            // Each string becomes one Attributes set, so several attributes for one component must
            // share one multiline string. A single string that fails to parse stops the whole
            // solve.
            if (DA.GetDataList(ParamInfos.ComponentAttributes.Name, componentAttributeStrings))
            {
                try
                {
                    foreach (var attributeString in componentAttributeStrings)
                        componentAttributes.Add(Attributes.Parse(attributeString, true));
                }
                catch (Exception e)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Attributes parsing error: " + e.Message);
                    solverInputs.BadInputs = true;
                    return null;
                }
            }

            // Each read below is guarded by the parameter's presence, because the inputs not used
            // by the current type are not registered. A null item keeps its place as a null
            // position, so indices stay aligned with the other lists. Non-null items are cast
            // through PositionGoo and cloned.
            var positions = new List<Position>();
            var positionGhs = new List<IGH_Goo>();
            if (Params.IndexOfInputParam(ParamInfos.Position.Name) >= 0)
                if (DA.GetDataList(ParamInfos.Position.Name, positionGhs))
                    positions = positionGhs.Select(g =>
                    {
                        if (g != null)
                        {
                            var goo = new PositionGoo();
                            goo.CastFrom(g);
                            return goo.Value.Clone();
                        }

                        return null;
                    }).ToList();

            List<GH_Goo<ModelObject>> mainParts = new List<GH_Goo<ModelObject>>();
            if (Params.IndexOfInputParam(ParamInfos.MainPart.Name) >= 0)
                DA.GetDataList(ParamInfos.MainPart.Name, mainParts);

            List<GH_Goo<ModelObject>> secondaryParts = new List<GH_Goo<ModelObject>>();
            if (Params.IndexOfInputParam(ParamInfos.SecondaryPart.Name) >= 0)
                DA.GetDataList(ParamInfos.SecondaryPart.Name, secondaryParts);

            // The trees stay null when their parameter is absent, and the grouping below uses that
            // to choose a source.
            GH_Structure<IGH_Goo> secondaryPartsTree = null;
            if (Params.IndexOfInputParam(ParamInfos.SecondaryParts.Name) >= 0)
                DA.GetDataTree(ParamInfos.SecondaryParts.Name, out secondaryPartsTree);

            var inputPoints = new List<GH_Point>();
            if (Params.IndexOfInputParam(ParamInfos.InputPoint.Name) >= 0)
                DA.GetDataList(ParamInfos.InputPoint.Name, inputPoints);

            GH_Structure<GH_Point> inputPointsTree = null;
            if (Params.IndexOfInputParam(ParamInfos.Input2Points.Name) >= 0)
                DA.GetDataTree(ParamInfos.Input2Points.Name, out inputPointsTree);

            GH_Structure<GH_Point> nInputPointsTree = null;
            if (Params.IndexOfInputParam(ParamInfos.InputNPoints.Name) >= 0)
                DA.GetDataTree(ParamInfos.InputNPoints.Name, out nInputPointsTree);

            List<IGH_GeometricGoo> geometries = new List<IGH_GeometricGoo>();
            if (Params.IndexOfInputParam(ParamInfos.InputPointOrLine.Name) >= 0)
                DA.GetDataList(ParamInfos.InputPointOrLine.Name, geometries);

            List<GH_Goo<ComponentInput>> componentInputs = new List<GH_Goo<ComponentInput>>();
            if (Params.IndexOfInputParam(ParamInfos.PluginInput.Name) >= 0)
                DA.GetDataList(ParamInfos.PluginInput.Name, componentInputs);

            // The main part order sets the order against which secondary groups and point groups
            // are paired.
            List<ModelObject> mainObjects = mainParts.Select(b => b.Value).ToList();

            // A flat SecondaryPart list wins, with each part forming its own group. For a tree
            // with one branch and more than one main object, each item becomes its own group:
            // mains [M1,M2] with {0:[S1,S2]} give [[S1],[S2]]. Otherwise each branch is one group:
            // main [M1] with {0:[S1,S2]} gives [[S1,S2]]. Tree items are cast to
            // GH_Goo<ModelObject>. The result stays null when neither input has data.
            List<List<ModelObject>> secondaryObjectGroups = null;
            if (secondaryParts.Any())
                secondaryObjectGroups = secondaryParts.Select(o => new List<ModelObject> { o.Value }).ToList();
            else if (secondaryPartsTree != null)
            {
                if (secondaryPartsTree.Branches.Count == 1 && mainObjects.Count > 1)
                    secondaryObjectGroups = secondaryPartsTree.Branches[0].Select(o => new List<ModelObject> { ((GH_Goo<ModelObject>)o).Value }).ToList();
                else
                    secondaryObjectGroups = secondaryPartsTree.Branches.Select(b => b.Select(o => ((GH_Goo<ModelObject>)o).Value).ToList()).ToList();
            }

            // Sources are tried in a fixed order, and only the first one with data is used. The
            // order is point-or-line geometry, then single input points (each one a one-point
            // group), then the two-point tree, then the N-point tree.
            List<List<Point>> pointGroups = null;
            if (geometries.Any())
            {
                // Each geometry gives a [start, end] pair. A point gives a null or repeated second
                // point, which is replaced by a copy raised 1000 in Z, so (0,0,0) becomes
                // [(0,0,0),(0,0,1000)].
                pointGroups = GeometryRhino2Tekla.GetCurveEndpoints(geometries).Select(t => new[] { t.Item1, t.Item2 }.ToList()).ToList();
                foreach (var pointGroup in pointGroups)
                {
                    if (pointGroup[1] == null || pointGroup[1] == pointGroup[0])
                    {
                        var p = new Point(pointGroup[0]);
                        p.Z += 1000;

                        pointGroup[1] = p;
                    }
                }
            }
            else if (inputPoints.Any())
                pointGroups = inputPoints.Select(p => new List<Point> { GeometryHelper.GetTeklaPoint(p.Value) }).ToList();
            else if (inputPointsTree != null && inputPointsTree.DataCount > 0)
            {
                // Each branch becomes one group. A one-point branch gets a raised copy appended as
                // its second point, while branches with two or more points are kept unchanged.
                pointGroups = inputPointsTree.Branches.Select(b => b.Select(p => GeometryHelper.GetTeklaPoint(p.Value)).ToList()).ToList();
                foreach (var pointGroup in pointGroups)
                {
                    if (pointGroup.Count == 1)
                    {
                        var p = new Point(pointGroup[0]);
                        p.Z += 1000;
                        pointGroup.Add(p);
                    }
                }
            }
            else if (nInputPointsTree != null)
            {
                // The same one-branch rule as the secondary parts tree: a single branch against
                // several main objects is split into one-point groups, one per point.
                if (nInputPointsTree.Branches.Count == 1 && mainObjects.Count > 1)
                    pointGroups = nInputPointsTree.Branches[0].Select(p => new List<Point> { GeometryHelper.GetTeklaPoint(p.Value) }).ToList();
                else
                    pointGroups = nInputPointsTree.Branches.Select(b => b.Select(p => GeometryHelper.GetTeklaPoint(p.Value)).ToList()).ToList();
            }

            List<ComponentInput> componentInputs2 = componentInputs.Select(b => b.Value).ToList();

            // Every list is passed on even when it is empty or null; the solver input class for
            // the type decides which ones it uses.
            solverInput.Items = items;
            solverInput.AttributeFiles = attributeFileNames;
            solverInput.Attributes = componentAttributes;
            solverInput.Positions = positions;
            solverInput.MainObjects = mainObjects;
            solverInput.SecondaryObjectGroups = secondaryObjectGroups;
            solverInput.PointGroups = pointGroups;
            solverInput.ComponentInputs = componentInputs2;

            solverInputs.Add(solverInput);

            // Warns when there are more attribute sets than components to create, for example
            // three attribute strings for one component, but still returns the inputs.
            if (solverInput.Count > 0 && componentAttributes.Count > solverInput.Count)
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, $"There are more sets of component input attributes than there are components to be created.\n" +
                    $"    If all the input attributes should apply to the same component, they must be in the same text string, separated by newlines (i.e attributes should be grouped as multiline data, NOT as lists).");

            return solverInputs;
        }

        /// <summary>
        /// Adds the parameter only if no input with its Name exists, so repeated calls are
        /// harmless. It sets NickName right away because the change handler only reacts to later
        /// changes of the full-names setting.
        /// </summary>
        private void AddInput(IGH_Param param, GH_InstanceDescription description)
        {
            if (Params.IndexOfInputParam(description.Name) < 0)
            {
                Params.RegisterInputParam(param);
                param.NickName = Grasshopper.CentralSettings.CanvasFullNames ? description.Name : description.NickName;
            }
        }

        /// <summary>
        /// Removes whichever registered input carries the description's Name; if none is found it
        /// does nothing. Any exception from unregistering is ignored, so the layout change goes on
        /// with the remaining inputs.
        /// </summary>
        private void RemoveInput(IGH_Param param, GH_InstanceDescription description)
        {
            if (Params.IndexOfInputParam(description.Name) >= 0)
            {
                try
                {
                    var input = Params.Input[Params.IndexOfInputParam(description.Name)];
                    Params.UnregisterInputParameter(input);
                }
                catch
                {

                }
            }
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary;

        protected override Bitmap Icon => Properties.Resources.IconComponentInput;
    }
}
