/*
 * Builds the inputs for creating a Tekla component from a catalog component name and reshapes its
 * own Grasshopper inputs to fit that catalog item's type. Nine optional input parameters are
 * created once, registered and then unregistered again, so the component holds them without
 * showing them. On each solve, GetSolverInput looks up the item by name and compares its type with
 * the type recorded on the last solve. If the type changed, it swaps the needed parameters in or
 * out through AddInput and RemoveInput, records the new type, expires the solution and returns
 * null. Otherwise it reads whichever inputs are attached and converts them into objects, point
 * groups, positions and attributes, packed into a solver input for that type.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Data;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using AllaTo.Properties;
using AllaTo.Tools;
using AllaTo.Types;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using Grasshopper; using Point = Tekla.Structures.Geometry3d.Point;


namespace AllaTo.Components
{
    public class CreateComponentComponent : CreateModelObjectComponent, IGH_VariableParameterComponent
    {
        // Variable params
        IGH_Param _mainPartParam;
        /// <summary>
        /// These parameter instances are kept for the component's whole life, so that adding an
        /// input back after a type change reattaches the same object with its settings (access,
        /// grafting, optional flag) instead of building a new one.
        /// </summary>
        IGH_Param _secondaryPartParam;
        IGH_Param _secondaryPartsParam;
        Param_Point _inputPointParam;
        Param_Point _input2PointsParam;
        Param_Point _inputNPointsParam;
        Param_Geometry _inputPointOrLineParam;
        IGH_Param _customComponentInputParam;
        IGH_Param _positionParam;

        // Variables and member variables
        ComponentItem.ComponentTypeEnum _previousComponentType;

        /// <summary>
        /// The parameter descriptions for the component come from
        /// ParamInfos.CreateComponentComponent; all input and output names used below also come
        /// from ParamInfos, and inputs are found by those names.
        /// </summary>
        public CreateComponentComponent() : base(ParamInfos.CreateComponentComponent)
        {
            // Empty inputs do not trigger deletion, and that option is hidden from the user;
            // deletion on input modification is on and left visible.
            DeleteIfInputIsEmpty = false;
            DeleteIfInputIsEmptyVisible = false;
            DeleteOnInputModifications = true;
            DeleteOnInputModificationsVisible = true;
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // The component name is the only input not marked optional and the only one read with
            // item access; GetSolverInput stops when it is missing.
            pManager.AddParameter(new Param_String
            {
                Name = ParamInfos.ComponentItem.Name,
                NickName = ParamInfos.ComponentItem.NickName,
                Description = ParamInfos.ComponentItem.Description,
                Access = GH_ParamAccess.item,
            });
            // Attribute files and attribute strings are optional lists shared by every component
            // type, so they stay attached regardless of the selected item.
            pManager.AddTextParameter(ParamInfos.AttributeFile.Name, ParamInfos.AttributeFile.NickName, ParamInfos.AttributeFile.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddTextParameter(ParamInfos.ComponentAttributes.Name, ParamInfos.ComponentAttributes.NickName, ParamInfos.ComponentAttributes.Description, GH_ParamAccess.list);
            pManager[pManager.ParamCount - 1].Optional = true;

            // Graft mapping puts each incoming item in its own branch, so with list access every
            // solve iteration sees a one-item list, and one component input is built per item.
            _positionParam = new Param_GenericObject
            {
                Name = ParamInfos.Position.Name,
                NickName = ParamInfos.Position.NickName,
                Description = ParamInfos.Position.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Graft,
            };

            _mainPartParam = new Param_GenericObject
            {
                Name = ParamInfos.MainPart.Name,
                NickName = ParamInfos.MainPart.NickName,
                Description = ParamInfos.MainPart.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Graft,
            };

            _secondaryPartParam = new Param_GenericObject
            {
                Name = ParamInfos.SecondaryPart.Name,
                NickName = ParamInfos.SecondaryPart.NickName,
                Description = ParamInfos.SecondaryPart.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Graft,
            };

            // Tree access hands the whole tree to one solve, so branch structure can be used to
            // group secondary parts; GetSolverInput decides the grouping.
            _secondaryPartsParam = new Param_GenericObject
            {
                Name = ParamInfos.SecondaryParts.Name,
                NickName = ParamInfos.SecondaryParts.NickName,
                Description = ParamInfos.SecondaryParts.Description,
                Access = GH_ParamAccess.tree,
                Optional = true,
            };

            _inputPointParam = new Param_Point
            {
                Name = ParamInfos.InputPoint.Name,
                NickName = ParamInfos.InputPoint.NickName,
                Description = ParamInfos.InputPoint.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Graft,
            };

            // Tree access here lets each branch form one group of points, so two points per branch
            // can be paired up.
            _input2PointsParam = new Param_Point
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
                Optional = true,
            };

            _inputPointOrLineParam = new Param_Geometry
            {
                Name = ParamInfos.InputPointOrLine.Name,
                NickName = ParamInfos.InputPointOrLine.NickName,
                Description = ParamInfos.InputPointOrLine.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
                DataMapping = GH_DataMapping.Graft,
            };

            // This input is not grafted, so the whole list of custom component inputs reaches a
            // single solve.
            _customComponentInputParam = new Param_GenericObject
            {
                Name = ParamInfos.CustomComponentInput.Name,
                NickName = ParamInfos.CustomComponentInput.NickName,
                Description = ParamInfos.CustomComponentInput.Description,
                Access = GH_ParamAccess.list,
                Optional = true,
            };
            
            // Each variable parameter is briefly registered and then removed, leaving the visible
            // inputs as the three fixed ones plus whatever the base class adds; type-specific
            // inputs appear later through AddInput.
            RegisterVariableParameter(_positionParam, ParamInfos.Position);
            RegisterVariableParameter(_mainPartParam, ParamInfos.MainPart);
            RegisterVariableParameter(_secondaryPartParam, ParamInfos.SecondaryPart);
            RegisterVariableParameter(_secondaryPartsParam, ParamInfos.SecondaryParts);
            RegisterVariableParameter(_inputPointParam, ParamInfos.InputPoint);
            RegisterVariableParameter(_input2PointsParam, ParamInfos.Input2Points);
            RegisterVariableParameter(_inputNPointsParam, ParamInfos.InputNPoints);
            RegisterVariableParameter(_inputPointOrLineParam, ParamInfos.InputPointOrLine);
            RegisterVariableParameter(_customComponentInputParam, ParamInfos.CustomComponentInput);

            //This call makes assures the changes to params are registered
            Params.OnParametersChanged();
            
            // The base class registers its own inputs after this component's fixed ones, so inputs
            // added later by AddInput come after the base inputs.
            base.RegisterInputParams(pManager);
        }

        private void RegisterVariableParameter(IGH_Param param, GH_InstanceDescription description)
        {
            // Registering first is what lets the following name lookup find the parameter; it is
            // then unregistered by the instance found under that name.
            Params.RegisterInputParam(param);
            RegisterFullNameChangeEvent(description);
            Params.UnregisterInputParameter(Params.Input[Params.IndexOfInputParam(description.Name)]);
        }

        // This solves a bug with full name displaying
        private void RegisterFullNameChangeEvent(GH_InstanceDescription paramDescription)
        {
            // Subscribes a handler to the static full-names setting event, one per variable
            // parameter. When the setting flips, the handler updates the nickname only if a
            // parameter with this name is attached at that moment; detached parameters get their
            // nickname set in AddInput when they return.
            CentralSettings.CanvasFullNamesChanged += () =>
            {
                if (Params.IndexOfInputParam(paramDescription.Name) >= 0)
                {
                    Params.Input[Params.IndexOfInputParam(paramDescription.Name)].NickName = CentralSettings.CanvasFullNames ? paramDescription.Name : paramDescription.NickName;
                }
            };
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // The single output carries the created Tekla component, registered through the base
            // class helper with the TeklaComponent description.
            RegisterGenericModelObjectOutputParam(pManager, ParamInfos.TeklaComponent);

            base.RegisterOutputParams(pManager);
        }

        #region IGH_VariableParameterComponent Members

        /// <summary>
        /// Inserting and removing parameters is denied from the canvas, so the set of variable
        /// inputs changes only through AddInput and RemoveInput in GetSolverInput.
        /// </summary>
        public bool CanInsertParameter(GH_ParameterSide side, int index)
        {
            return false;
        }

        public bool CanRemoveParameter(GH_ParameterSide side, int index)
        {
            return false;
        }

        /// <summary>
        /// No parameter is ever created from the canvas, since insertion is never allowed.
        /// </summary>
        public IGH_Param CreateParameter(GH_ParameterSide side, int index)
        {
            return null;
        }

        public bool DestroyParameter(GH_ParameterSide side, int index)
        {
            return false;
        }

        /// <summary>
        /// Nothing needs adjusting after parameter changes, because the code sets names and
        /// nicknames itself when it attaches a parameter.
        /// </summary>
        public void VariableParameterMaintenance()
        {
                
        }

        #endregion

        /// <summary>
        /// Returns null whenever nothing should be built on this pass: no name, an unsupported
        /// type, a type change that has just reshaped the inputs, or unparsable attributes.
        /// Otherwise returns a SolverInputs holding one type-specific solver input.
        /// </summary>
        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            SolverInputs solverInput = new SolverInputs(false, false);

            IBaseComponentSolverInput solverInputObject = null;

            // Component item name
            string componentName = null;
            // Without a component name there is nothing to look up, so the solve stops here before
            // the catalog is queried.
            if (!DA.GetData(ParamInfos.ComponentItem.Name, ref componentName))
            {
                solverInput.EmptyInputs = true;
                return null;
            }

            // Component item follow logic
            ComponentItem componentItem = Catalog.ComponentHelper.GetComponentItem(componentName);

            // Every supported type follows the same pattern: create its solver input object, and
            // if the type differs from the previous solve, reshape the inputs and abandon this
            // pass.
            switch (componentItem.Type)
            {
                // A catalog item takes only the custom component input; every part, point and
                // position input is detached.
                case ComponentItem.ComponentTypeEnum.Catalog:
                    solverInputObject = new ComponentSolverInput();
                    if (_previousComponentType != componentItem.Type)
                    {
                        RemoveInput(_mainPartParam, ParamInfos.MainPart);
                        RemoveInput(_secondaryPartParam, ParamInfos.SecondaryPart);
                        RemoveInput(_secondaryPartsParam, ParamInfos.SecondaryParts);
                        RemoveInput(_inputPointParam, ParamInfos.InputPoint);
                        RemoveInput(_input2PointsParam, ParamInfos.Input2Points);
                        RemoveInput(_inputNPointsParam, ParamInfos.InputNPoints);
                        RemoveInput(_inputPointOrLineParam, ParamInfos.InputPointOrLine);
                        AddInput(_customComponentInputParam, ParamInfos.CustomComponentInput);
                        RemoveInput(_positionParam, ParamInfos.Position);

                        // Notifies Grasshopper once after all additions and removals, so the
                        // canvas layout is rebuilt in one step.
                        Params.OnParametersChanged();

                        _previousComponentType = componentItem.Type;
                        // The data access for this pass belongs to the old input layout, so the
                        // solve is rescheduled and null returned; the next pass reads from the new
                        // inputs with the type already recorded.
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                // A connection takes the main part plus either a single secondary part list or a
                // tree of secondary parts.
                case ComponentItem.ComponentTypeEnum.Connection:
                    solverInputObject = new ConnectionSolverInput();
                    if (_previousComponentType != componentItem.Type)
                    {
                        AddInput(_mainPartParam, ParamInfos.MainPart);
                        AddInput(_secondaryPartParam, ParamInfos.SecondaryPart);
                        AddInput(_secondaryPartsParam, ParamInfos.SecondaryParts);
                        RemoveInput(_inputPointParam, ParamInfos.InputPoint);
                        RemoveInput(_input2PointsParam, ParamInfos.Input2Points);
                        RemoveInput(_inputNPointsParam, ParamInfos.InputNPoints);
                        RemoveInput(_inputPointOrLineParam, ParamInfos.InputPointOrLine);
                        RemoveInput(_customComponentInputParam, ParamInfos.CustomComponentInput);
                        RemoveInput(_positionParam, ParamInfos.Position);

                        Params.OnParametersChanged();

                        _previousComponentType = componentItem.Type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                // A custom part takes the point-or-line geometry and positions, and no part
                // inputs.
                case ComponentItem.ComponentTypeEnum.CustomPart:
                    solverInputObject = new CustomPartSolverInput();
                    if (_previousComponentType != componentItem.Type)
                    {
                        RemoveInput(_mainPartParam, ParamInfos.MainPart);
                        RemoveInput(_secondaryPartParam, ParamInfos.SecondaryPart);
                        RemoveInput(_secondaryPartsParam, ParamInfos.SecondaryParts);
                        RemoveInput(_inputPointParam, ParamInfos.InputPoint);
                        RemoveInput(_input2PointsParam, ParamInfos.Input2Points);
                        RemoveInput(_inputNPointsParam, ParamInfos.InputNPoints);
                        AddInput(_inputPointOrLineParam, ParamInfos.InputPointOrLine);
                        RemoveInput(_customComponentInputParam, ParamInfos.CustomComponentInput);
                        AddInput(_positionParam, ParamInfos.Position);

                        Params.OnParametersChanged();

                        _previousComponentType = componentItem.Type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                // A detail takes a main part and a single input point.
                case ComponentItem.ComponentTypeEnum.Detail:
                    solverInputObject = new DetailSolverInput();
                    if (_previousComponentType != componentItem.Type)
                    {
                        AddInput(_mainPartParam, ParamInfos.MainPart);
                        RemoveInput(_secondaryPartParam, ParamInfos.SecondaryPart);
                        RemoveInput(_secondaryPartsParam, ParamInfos.SecondaryParts);
                        AddInput(_inputPointParam, ParamInfos.InputPoint);
                        RemoveInput(_input2PointsParam, ParamInfos.Input2Points);
                        RemoveInput(_inputNPointsParam, ParamInfos.InputNPoints);
                        RemoveInput(_inputPointOrLineParam, ParamInfos.InputPointOrLine);
                        RemoveInput(_customComponentInputParam, ParamInfos.CustomComponentInput);
                        RemoveInput(_positionParam, ParamInfos.Position);

                        Params.OnParametersChanged();

                        _previousComponentType = componentItem.Type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                // A seam takes the main part, both secondary part inputs, and both the two-point
                // and N-point inputs; the point inputs are tried in a fixed order further down.
                case ComponentItem.ComponentTypeEnum.Seam:
                    solverInputObject = new SeamSolverInput();
                    if (_previousComponentType != componentItem.Type)
                    {
                        AddInput(_mainPartParam, ParamInfos.MainPart);
                        AddInput(_secondaryPartParam, ParamInfos.SecondaryPart);
                        AddInput(_secondaryPartsParam, ParamInfos.SecondaryParts);
                        RemoveInput(_inputPointParam, ParamInfos.InputPoint);
                        AddInput(_input2PointsParam, ParamInfos.Input2Points);
                        AddInput(_inputNPointsParam, ParamInfos.InputNPoints);
                        RemoveInput(_inputPointOrLineParam, ParamInfos.InputPointOrLine);
                        RemoveInput(_customComponentInputParam, ParamInfos.CustomComponentInput);
                        RemoveInput(_positionParam, ParamInfos.Position);

                        Params.OnParametersChanged();

                        _previousComponentType = componentItem.Type;
                        ExpireSolution(true);
                        return null;
                    }
                    break;
                // Any other catalog type is reported as an error and nothing is created.
                default:
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "ComponentItem type not supported: " + componentItem.Type);
                    return null;
            }

            // Attribute files
            List<string> attributeFiles = new List<string>();
            DA.GetDataList(ParamInfos.AttributeFile.Name, attributeFiles);

            // Attributes
            List<Attributes> attributes = new List<Attributes>();
            List<string> attributeStrings = new List<string>();
            // Each attribute string becomes one Attributes object. Any parse failure aborts the
            // whole solve with BadInputs set, so no component is built from a partial attribute
            // list.
            if (DA.GetDataList(ParamInfos.ComponentAttributes.Name, attributeStrings))
            {
                try
                {
                    foreach (string attributeString in attributeStrings)
                    {
                        attributes.Add(Tools.Attributes.Parse(attributeString, true));
                    }
                } catch(Exception e)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Attributes parsing error: " + e.Message);
                    solverInput.BadInputs = true;
                    return null;
                }
                
            }

            // Positions
            List<Position> positions = new List<Position>();
            var rawPositions = new List<IGH_Goo>();
            // Each optional input is read only when currently attached, because its presence
            // depends on the selected type.
            if (Params.IndexOfInputParam(ParamInfos.Position.Name) >= 0 && DA.GetDataList(ParamInfos.Position.Name, rawPositions))
            {
                positions = rawPositions.Select(g =>
                {
                    // Null entries fail this test and become null positions, so the position list
                    // keeps the same length as the input.
                    if (g is IGH_Goo)
                    {
                        PositionGoo temp = new PositionGoo();
                        // Each item is cast into a PositionGoo, and a clone of its value is stored
                        // rather than the value itself.
                        temp.CastFrom(g);
                        return temp.Value.Clone();
                    }
                    return null;
                }).ToList();
            }

            // Main objects
            List<GH_Goo<ModelObject>> rawMainObjects = new List<GH_Goo<ModelObject>>();
            if (Params.IndexOfInputParam(ParamInfos.MainPart.Name) >= 0)
            {
                DA.GetDataList(ParamInfos.MainPart.Name, rawMainObjects);
            }

            // Secondary objects
            List<GH_Goo<ModelObject>> rawSecondaryObjects = new List<GH_Goo<ModelObject>>();
            if (Params.IndexOfInputParam(ParamInfos.SecondaryPart.Name) >= 0)
            {
                DA.GetDataList(ParamInfos.SecondaryPart.Name, rawSecondaryObjects);
            }

            // Secondary objects 2
            GH_Structure<IGH_Goo> rawSecondaryObjects2 = null;
            // The secondary parts tree is read whole; it stays null when the input is detached,
            // which the grouping below relies on.
            if (Params.IndexOfInputParam(ParamInfos.SecondaryParts.Name) >= 0)
            {
                DA.GetDataTree(ParamInfos.SecondaryParts.Name, out rawSecondaryObjects2);
            }

            // Points
            List<GH_Point> rawPoints = new List<GH_Point>();
            if (Params.IndexOfInputParam(ParamInfos.InputPoint.Name) >= 0)
            {
                DA.GetDataList(ParamInfos.InputPoint.Name, rawPoints);
            }

            GH_Structure<GH_Point> rawPoints2 = null;
            if (Params.IndexOfInputParam(ParamInfos.Input2Points.Name) >= 0)
            {
                DA.GetDataTree(ParamInfos.Input2Points.Name, out rawPoints2);
            }

            GH_Structure<GH_Point> rawNPoints = null;
            if (Params.IndexOfInputParam(ParamInfos.InputNPoints.Name) >= 0)
            {
                DA.GetDataTree(ParamInfos.InputNPoints.Name, out rawNPoints);
            }

            // PointOrLine
            List<IGH_GeometricGoo> rawPointOrLine = new List<IGH_GeometricGoo>();
            if (Params.IndexOfInputParam(ParamInfos.InputPointOrLine.Name) >= 0)
            {
                DA.GetDataList(ParamInfos.InputPointOrLine.Name, rawPointOrLine);
            }

            // ComponentInputs
            List<GH_Goo<ComponentInput>> rawComponentInputs = new List<GH_Goo<ComponentInput>>();
            if (Params.IndexOfInputParam(ParamInfos.CustomComponentInput.Name) >= 0)
            {
                DA.GetDataList(ParamInfos.CustomComponentInput.Name, rawComponentInputs);
            }

            // Main objects are unwrapped from their goo wrappers in input order.
            var mainObjects = rawMainObjects.Select(b => b.Value).ToList();

            List<List<ModelObject>> secondaryObjectGroups = null;
            // The single secondary part list takes precedence over the tree; each of its objects
            // becomes a group of one.
            if (rawSecondaryObjects.Any())
            {
                secondaryObjectGroups = rawSecondaryObjects.Select(o => new List<ModelObject>() { o.Value }).ToList();
            } else if (rawSecondaryObjects2 != null)
            {
                // A tree with one branch while there are several main objects is split into
                // one-object groups, pairing one secondary with each main object. Example: main
                // [A, B], tree {0: [C, D]} gives [[C], [D]]; main [A] with the same tree gives
                // [[C, D]]. Tree items must be GH_Goo<ModelObject>, or the cast throws.
                if (rawSecondaryObjects2.Branches.Count == 1 && mainObjects.Count > 1)
                {
                    secondaryObjectGroups = rawSecondaryObjects2.Branches[0].Select(o => new List<ModelObject>() { ((GH_Goo<ModelObject>)o).Value }).ToList();
                } else
                {
                    secondaryObjectGroups = rawSecondaryObjects2.Branches.Select(b => b.Select(o => ((GH_Goo<ModelObject>)o).Value).ToList()).ToList();
                }
            }

            List<List<Point>> pointGroups = null;
            // Point groups are taken from the first non-empty source in this order: point-or-line
            // geometry, single points, the two-point tree, then the N-point tree.
            if (rawPointOrLine.Any())
            {
                // Each curve or point yields a start and end pair, turned into a two-point group.
                pointGroups = GeometryRhino2Tekla.GetCurveEndpoints(rawPointOrLine).
                               Select(t => new Point[] { t.Item1, t.Item2 }.ToList()).ToList();

                // If line end point is null or identical to start point replace it with a new point that is 1000 mm directly above the start point
                foreach (List<Point> pointPair in pointGroups)
                {
                    // Example: a start of (100, 200, 0) with a null end gets the end (100, 200,
                    // 1000). A copy is made, so the start point itself is not moved.
                    if (pointPair[1] == null || pointPair[1] == pointPair[0])
                    {
                        Point endPoint = new Point(pointPair[0]);
                        endPoint.Z += 1000;
                        pointPair[1] = endPoint;
                    }
                }
            }
            else if (rawPoints.Any())
            {
                // Every single input point becomes its own group of one, after conversion to a
                // Tekla point.
                pointGroups = rawPoints.Select(p => new List<Point>() { GeometryHelper.GetTeklaPoint(p.Value) }).ToList();
            }
            else if (rawPoints2 != null && rawPoints2.DataCount > 0)
            {
                // Each branch becomes one point group, in branch order.
                pointGroups = rawPoints2.Branches.Select(b => b.Select(p => GeometryHelper.GetTeklaPoint(p.Value)).ToList()).ToList();

                // If the group only contains one point set the Z-coordinate of the second point 1000 mm above the first
                foreach (List<Point> pointGroup in pointGroups)
                {
                    // Example: a branch holding only (5, 5, 0) becomes [(5, 5, 0), (5, 5, 1000)];
                    // branches with two or more points are left as they are.
                    if (pointGroup.Count == 1)
                    {
                        Point pnt = new Point(pointGroup[0]);
                        pnt.Z += 1000;
                        pointGroup.Add(pnt);
                    }
                }
            }
            else if (rawNPoints != null)
            {
                // Uses the same one-branch rule as the secondary parts: with one branch and
                // several main objects, each point becomes its own group; otherwise each branch is
                // one group.
                pointGroups = (rawNPoints.Branches.Count == 1 && mainObjects.Count > 1) ?
                               rawNPoints.Branches[0].Select(p => new List<Point>() { GeometryHelper.GetTeklaPoint(p.Value) }).ToList() :
                               rawNPoints.Branches.Select(b => b.Select(p => GeometryHelper.GetTeklaPoint(p.Value)).ToList()).ToList();
            }

            var componentInputs = rawComponentInputs.Select(b => b.Value).ToList();
            
            // Construct Input object    
            solverInputObject.Item = componentItem;
            solverInputObject.AttributeFiles = attributeFiles;
            solverInputObject.Attributes = attributes;
            solverInputObject.Positions = positions;
            solverInputObject.MainObjects = mainObjects;
            solverInputObject.SecondaryObjectGroups = secondaryObjectGroups;
            solverInputObject.PointGroups = pointGroups;
            solverInputObject.ComponentInputs = componentInputs;

            solverInput.Add(solverInputObject);
            // Each parsed attribute string counts as one set. When there are more sets than the
            // solver input's Count, the user is only warned, and the solve still returns the
            // input.
            if (attributes.Count > solverInputObject.Count)
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "There are more sets of component input attributes than there are components to be created.\n" +
                    "    If all the input attributes should apply to the same component, they must be in the same text string, separated by newlines (i.e attributes should be grouped as multiline data, NOT as lists).");
            }
            
            return solverInput;
        }

        /// <summary>
        /// Does nothing when a parameter with this name is already attached, so repeated calls
        /// never duplicate an input. A newly attached parameter gets its nickname from the current
        /// full-names setting, because the event handler ignores detached parameters.
        /// </summary>
        private void AddInput(IGH_Param param, GH_InstanceDescription description)
        {
            if (Params.IndexOfInputParam(description.Name) < 0)
            {
                Params.RegisterInputParam(param);
                param.NickName = CentralSettings.CanvasFullNames ? description.Name : description.NickName;
            }
        }

        /// <summary>
        /// Removes whichever parameter is attached under this name, looked up again rather than
        /// taken from the argument, and does nothing when none is attached.
        /// </summary>
        private void RemoveInput(IGH_Param param, GH_InstanceDescription description)
        {
            if (Params.IndexOfInputParam(description.Name) >= 0)
            {
                try
                {
                    // Any exception from lookup or unregistration is swallowed, so a failed
                    // removal leaves the input in place without stopping the reshape.
                    IGH_Param p = Params.Input[Params.IndexOfInputParam(description.Name)];
                    Params.UnregisterInputParameter(p);
                } catch {
                    // Grasshopper doesn't always recognize parameters as registered, so we can just ignore the exception
                }     
            }
        }

        #region Icon

        /// <summary>
        /// Places the component in the secondary group of its toolbar panel.
        /// </summary>
        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary; }
        }

        /// <summary>
        /// The icon comes from the embedded Component resource.
        /// </summary>
        protected override Bitmap Icon
        {
            get
            {
                return Resources.Component;
            }
        }
        #endregion Icon
    }
}
