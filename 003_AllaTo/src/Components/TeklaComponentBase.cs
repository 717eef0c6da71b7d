/*
 * Grasshopper components that create Tekla Structures parts and points from Rhino geometry, or
 * read existing Tekla model objects back into Grasshopper. TeklaComponentBase is shared by the
 * rest: it mirrors preview hiding onto parameters, reports a missing Tekla connection, and derives
 * the component GUID from the runtime type. Creation components register their inputs, then turn
 * the Grasshopper trees into a SolverInputs object for their base classes to build parts from.
 * DeconstructModelObjectBaseComponent reads a list of model objects, blanks out invalid or
 * wrong-typed ones while keeping their positions, hands the list to a subclass, then passes the
 * objects through to an output.
 */
using Grasshopper.Kernel;
using AllaTo.Tools;
using System;
using System.Linq;
using System.Collections.Generic;
using System.Collections;
using Tekla.Structures.Model;
using AllaTo.Types;
using System.Windows.Forms;
using AllaTo.Properties;
using Tekla.Structures.Geometry3d;
using Rhino.Geometry;
using Grasshopper.Kernel.Data;
using System.Drawing;
using System.Reflection.Emit;
using Grasshopper.Kernel.Types;
using Point = Tekla.Structures.Geometry3d.Point;

namespace AllaTo.Components
{
    public abstract class TeklaComponentBase : GH_Component
    {
        protected TeklaComponentBase(GH_InstanceDescription info) : base(info.Name, info.NickName, info.Description, info.Category, info.SubCategory)
        {           
            // Subscribed in the constructor so that preview changes are handled from the first
            // time the component is placed.
            ObjectChanged += TeklaComponentBase_ObjectChanged;
        }

        private void TeklaComponentBase_ObjectChanged(IGH_DocumentObject sender, GH_ObjectChangedEventArgs e)
        {
            // When the component's preview is toggled, every parameter that is a preview object
            // takes the same Hidden flag, so hiding the component also hides its parameter
            // previews.
            if (e.Type == GH_ObjectEventType.PreviewExposure)
            {
                foreach (var previewObj in Params.Where(p => p is IGH_PreviewObject))
                    (previewObj as IGH_PreviewObject).Hidden = Hidden;
            }
        }

        /// <summary>
        /// Returns true only when ModelInteractor reports a connection; otherwise it adds one error
        /// message with hints and returns false, and the caller decides whether to stop solving.
        /// </summary>
        public bool IsConnectedToTekla()
        {
            if (ModelInteractor.IsConnected())
                return true;

            var msg = "";
            msg += $"Not connected to Tekla Structures {RallaDexInfo.TSVersion}.";
            msg += "\nMake sure you've opened a model in Tekla first, and then launch Rhino and Grasshopper.";
            msg += "\nMake sure you have a link version that targets the Tekla Structures version you're using.";
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, msg);
            return false;
        }

        public override Guid ComponentGuid
        {
            // The GUID is looked up from the concrete runtime type, so each subclass gets its own
            // identity without overriding this property.
            get { return VersionSpecificConstants.GetGuid(GetType()); }
        }
    }

    public class CreateSteelBeam2PtComponent : CreateBeam2PtBaseComponent
    {
        /// <summary>
        /// Steel beams use the SteelBeam default attributes; the point inputs and beam output come
        /// from CreateBeam2PtBaseComponent.
        /// </summary>
        public CreateSteelBeam2PtComponent() : base(ParamInfos.CreateSteelBeam2PtComponent, DefaultAttributes.SteelBeam)
        {
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary; }
        }
        protected override Bitmap Icon => Resources.SteelBeam2Pt;
    }

    public class CreateConcreteColumnComponent : CreateBeamBaseComponent
    {
        /// <summary>
        /// Passing BeamTypeEnum.COLUMN is what makes this component produce columns rather than
        /// plain beams.
        /// </summary>
        public CreateConcreteColumnComponent() : base(ParamInfos.CreateConcreteColumnComponent, DefaultAttributes.ConcreteColumn, Beam.BeamTypeEnum.COLUMN)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            // The column output is added before the base outputs, so it comes first in the output
            // order.
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaColumn);
            base.RegisterOutputParams(pManager);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary; }
        }
        protected override Bitmap Icon => Resources.ConcreteColumn;
    }

    public class CreateSteelColumnComponent : CreateBeamBaseComponent
    {
        public CreateSteelColumnComponent() : base(ParamInfos.CreateSteelColumnComponent, DefaultAttributes.SteelColumn, Beam.BeamTypeEnum.COLUMN)
        {

        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaColumn);
            base.RegisterOutputParams(pManager);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary; }
        }
        protected override Bitmap Icon => Resources.SteelColumn;
    }

    public class CreatePanelComponent : CreateBeamBaseComponent
    {
        /// <summary>
        /// Panels are built with the same beam base but with BeamTypeEnum.PANEL and the Panel
        /// default attributes.
        /// </summary>
        public CreatePanelComponent() : base(ParamInfos.CreatePanelComponent, DefaultAttributes.Panel, Beam.BeamTypeEnum.PANEL)
        {
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaPanel);
            base.RegisterOutputParams(pManager);
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.primary; }
        }
        protected override Bitmap Icon => Resources.ConcretePanel;
    }

    public abstract class CreateBeam2PtBaseComponent : CreatePartComponent
    {
        /// <summary>
        /// Two-point beams show the deforming attributes input.
        /// </summary>
        public override bool ShowDeformingAttributesInput => true;

        public CreateBeam2PtBaseComponent(GH_InstanceDescription info, PartAttributes defaultAttributes) : base(info, defaultAttributes)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Start and end points are optional tree inputs, added before the base inputs so they
            // come first.
            pManager.AddPointParameter(ParamInfos.StartPoint.Name, ParamInfos.StartPoint.NickName, ParamInfos.StartPoint.Description, GH_ParamAccess.tree);
            pManager[pManager.ParamCount - 1].Optional = true;

            pManager.AddPointParameter(ParamInfos.EndPoint.Name, ParamInfos.EndPoint.NickName, ParamInfos.EndPoint.Description, GH_ParamAccess.tree);
            pManager[pManager.ParamCount - 1].Optional = true;

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaBeam);
            base.RegisterOutputParams(pManager);
        }

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            SolverInputs solverInput = new SolverInputs(false, false);
            GH_Structure<GH_Point> pt_tree;
            // An absent or empty start tree only marks the inputs as empty; the method still goes
            // on to build a solver input.
            if (!DA.GetDataTree(ParamInfos.StartPoint.Name, out pt_tree) || pt_tree.DataCount == 0)
            {
                solverInput.EmptyInputs = true;
            }

            // The output tree is shaped after the start point tree.
            SetOutputStructure(pt_tree, false);

            // Flattened in tree order with null items kept, so start index i lines up with end
            // index i when an end tree is given.
            List<Point> startPts = pt_tree.Select(p => p == null ? null : GeometryHelper.GetTeklaPoint(p.Value)).ToList();
            GH_Structure<GH_Point> pt2_tree;
            DA.GetDataTree(ParamInfos.EndPoint.Name, out pt2_tree);
            List<Point> endPoints;
            // Without end points each branch becomes a closed chain: its non-null points are
            // rotated by one, so a branch A, B, C gives ends B, C, A and beams AB, BC and CA.
            if(pt2_tree == null || !pt2_tree.Any())
            {
                endPoints = new List<Point>();
                foreach (var ptList in pt_tree.Branches)
                {
                    // A branch holding only nulls adds no end points; its null starts are removed
                    // below.
                    if (ptList.Any(p => p != null))
                    {
                        var teklaPts = new Queue(ptList.Where(p => p != null).ToList());
                        // Moving the first point to the back of the queue is the rotation that
                        // pairs each point with the next one.
                        teklaPts.Enqueue(teklaPts.Dequeue());
                        endPoints.AddRange(teklaPts.Cast<GH_Point>().Select(p => GeometryHelper.GetTeklaPoint(p.Value)));
                    }
                }
                // A chain skips its null points and joins their neighbours.
                startPts.RemoveAll(p => p == null);
            }
            else
            {
                // Explicit end points are flattened in the same order, nulls kept, so they pair by
                // position with the start points.
                endPoints = pt2_tree.Select(p => p == null ? null : GeometryHelper.GetTeklaPoint(p.Value)).ToList();
            }
            
            // With 5 starts and 3 ends the first 3 starts are kept; with 3 starts and 5 ends the
            // last 2 ends are dropped by the pair filter below. Both cases raise a warning.
            if (startPts.Count != endPoints.Count)
            {
                if (startPts.Count > endPoints.Count)
                    startPts = startPts.GetRange(0, endPoints.Count);

                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Number of start- and end points not matching");
            }
            // A pair with a null point makes no beam, and unpaired end points go; the other pairs keep
            // their partners.
            var pairs = Enumerable.Range(0, startPts.Count).Where(i => startPts[i] != null && endPoints[i] != null).ToList();
            // Both lists are filtered by the same index list, so they stay equal in length and
            // start i still belongs to end i.
            startPts = pairs.Select(i => startPts[i]).ToList();
            endPoints = pairs.Select(i => endPoints[i]).ToList();

            var solverInput_ = new BeamSolverInput { StartPoints = startPts, EndPoints = endPoints };
            // The shared part attributes are read from the remaining inputs into the same solver
            // input.
            SetPartSolverInputAttributes(DA, solverInput_);

            solverInput.Add(solverInput_);
            return solverInput;
        }

        
    }

    public class CreatePointComponent : CreatePointBaseComponent
    {
        public CreatePointComponent() : base(ParamInfos.CreatePointComponent)
        {
            // Empty input deletes the created points, and the option that controls this is not
            // shown to the user.
            DeleteIfInputIsEmpty = true;
            DeleteIfInputIsEmptyVisible = false;
        }

        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            pManager.AddPointParameter(ParamInfos.Point.Name, ParamInfos.Point.NickName, ParamInfos.Point.Description, GH_ParamAccess.tree);
            pManager[pManager.ParamCount - 1].Optional = true;

            // The point type input reads one item and defaults to ControlPoint.
            pManager.AddParameter(new EnumParam<PointType>(ParamInfos.PointType, GH_ParamAccess.item, PointType.ControlPoint));
            pManager[pManager.ParamCount - 1].Optional = true;

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            base.RegisterOutputParams(pManager);
        }

        protected override SolverInputs GetSolverInput(IGH_DataAccess DA)
        {
            SolverInputs solverInput = new SolverInputs(false, false);

            GH_Structure<GH_Point> pt_tree;
            object value = null;

            // Missing or empty point data only marks the inputs as empty; processing goes on.
            if (!DA.GetDataTree(ParamInfos.Point.Name, out pt_tree) || pt_tree.DataCount == 0)
                solverInput.EmptyInputs = true;

            // If the type cannot be read, value is null and the fallback below applies.
            if (!DA.GetData(ParamInfos.PointType.Name, ref value))
                value = null;

            // Null points are dropped, so unlike the beam component this list does not keep tree
            // positions.
            List<Point> pt_list = pt_tree.Where(p => p!= null).Select(p => GeometryHelper.GetTeklaPoint(p.Value)).ToList();

            // A value that does not convert falls back to default(PointType), the enum's zero
            // value, not the ControlPoint default of the parameter.
            var type = value.ObjectToEnumValue<PointType>() ?? default(PointType);

            // Data that yields no usable point is handled by its first item: a null first item
            // gives a warning and empty inputs, and anything else gives an error and bad inputs.
            if (pt_tree.DataCount > 0 && !pt_list.Any())
            {
                if (pt_tree.First() == null)
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, ParamInfos.Point.Name + " input is null or invalid.");
                    solverInput.EmptyInputs = true;
                }
                else
                {
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "No points in input");
                    solverInput.BadInputs = true;
                }
            }

            // The inherited overload builds the actual solver input from the tree, the cleaned
            // point list and the chosen type.
            var solverInput_ = GetSolverInput(DA, pt_tree, pt_list, type);
            solverInput.Add(solverInput_);
            return solverInput;
        }

        public override GH_Exposure Exposure
        {
            get { return GH_Exposure.secondary; }
        }
        protected override Bitmap Icon => Resources.Points;
    }

    public abstract class DeconstructModelObjectBaseComponent : TeklaComponentBase
    {
        /// <summary>
        /// Set when the parameters are registered; the type list can be narrowed later by
        /// GetModelObjectInput.
        /// </summary>
        private Type[] _modelObjectInputTypes;
        TeklaModelObjectParam _modelObjectInputParam;
        TeklaModelObjectParam _modelObjectOutputParam;

        public DeconstructModelObjectBaseComponent(GH_InstanceDescription info) : base(info)
        {
        }

        public override void CreateAttributes()
        {
            // Custom attributes replace the default Grasshopper attributes for these components.
            this.m_attributes = new DeconstructModelObjectBaseComponentAttributes(this);
        }

        protected override void AppendAdditionalComponentMenuItems(ToolStripDropDown menu)
        {
            base.AppendAdditionalComponentMenuItems(menu);
            // Adds a context menu item that makes the input parameter fetch its model objects
            // again.
            Menu_AppendItem(menu,
                ParamInfos.RecomputeComponent.Name,
                RecomputeComponentMenuItem_Clicked).ToolTipText = ParamInfos.RecomputeComponent.Description;
        }

        private void RecomputeComponentMenuItem_Clicked(object sender, EventArgs e)
        {
            RefreshModelObjectInput();
        }

        /// <summary>
        /// No inputs by default; subclasses add theirs through RegisterModelObjectInputParam.
        /// </summary>
        protected override void RegisterInputParams(GH_InputParamManager pManager) { }
        protected virtual void RegisterModelObjectInputParam(GH_InputParamManager pManager, GH_InstanceDescription inputDescription, params Type[] types)
        {
            // The stored types are used later to blank out objects of other types.
            _modelObjectInputTypes = types;
            _modelObjectInputParam = new TeklaModelObjectParam(inputDescription, GH_ParamAccess.list, types);
            pManager.AddParameter(_modelObjectInputParam);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager) { }
        protected virtual void RegisterModelObjectOutputParam(GH_OutputParamManager pManager, GH_InstanceDescription outputDescription)
        {
            _modelObjectOutputParam = new TeklaModelObjectParam(outputDescription, GH_ParamAccess.list);
            pManager.AddParameter(_modelObjectOutputParam);
        }

        /// <summary>
        /// Returns null when the input is missing or empty, which makes SolveInstance skip solving.
        /// Otherwise it returns one entry per input item, with null for invalid or rejected
        /// objects.
        /// </summary>
        protected IList<ModelObject> GetModelObjectInput(IGH_DataAccess DA)
        {
            var modelObjectInput = new List<GH_Goo<ModelObject>>();
            if (!DA.GetDataList<GH_Goo<ModelObject>>(_modelObjectInputParam.Name, modelObjectInput) ||
                !modelObjectInput.Any())
            {
                return null;
            }
            
            // An object whose identifier is not valid becomes null, so its position in the list is
            // kept.
            IEnumerable<ModelObject> objects = modelObjectInput.Select(go => (go != null && go.Value.Identifier.IsValid()) ? (ModelObject)go.Value : null);

            if (_modelObjectInputTypes != null && _modelObjectInputTypes.Any())
            {
                // Deconstruct part components swap a BooleanPart for its operative part, and
                // BooleanPart is removed from the stored type list, so later calls also see the
                // narrowed list.
                if (typeof(DeconstructPartComponent).IsAssignableFrom(GetType()))
                {
                    objects = objects.Select(o => o is BooleanPart ? (o as BooleanPart).OperativePart : o);
                    _modelObjectInputTypes = _modelObjectInputTypes.Where(t => t != typeof(BooleanPart)).ToArray();
                }
                // Objects whose runtime type is not assignable to any accepted type become null
                // rather than being removed, which keeps the list aligned with the input.
                objects = objects.Select(o => o != null && _modelObjectInputTypes.Any(t => t.IsAssignableFrom(o.GetType())) ? o : null);
            }

            // If every entry ended up null, an error names the accepted types joined by " or ".
            // The list is still returned, so the subclass still runs.
            if (!objects.Any(o => o != null))
            {
                var objectTypeStr = _modelObjectInputTypes != null ? string.Join(" or ", _modelObjectInputTypes.Select(t => t.ToShortString())) : "";
                var msg = "Failed to collect Tekla objects" + (!string.IsNullOrWhiteSpace(objectTypeStr) ? $" of type {objectTypeStr}" : "");
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, msg);
            }

            return objects.ToList();
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            // A null result leaves all outputs unset.
            var objects = GetModelObjectInput(DA);
            if (objects != null)
            {
                SolveInstance(DA, objects);

                // The model-object output repeats the filtered input with nulls in place, so it
                // lines up item for item with the input list.
                if (_modelObjectOutputParam != null)
                    DA.SetDataList(_modelObjectOutputParam.Name, new List<GH_Goo<ModelObject>>(
                        objects.Select(o => o == null ? null : new TeklaModelObjectGoo(o))));
            }
        }

        protected abstract void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects);

        public void RefreshModelObjectInput()
        {
            // This and the highlight methods go through the input parameter set by
            // RegisterModelObjectInputParam, so they depend on that call having been made.
            _modelObjectInputParam.RefreshModelObjects();
        }

        public virtual void HighlightObjects()
        {
            _modelObjectInputParam.HighlightObjects();
        }

        public virtual void UnHighlightObjects()
        {
            _modelObjectInputParam.UnHighlightObjects();
        }
    }

    public class GetBeamComponent : GetPartComponent
    {
        public GetBeamComponent() : base(ParamInfos.GetBeamComponent) { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Both straight beams and poly beams are accepted; objects of any other type arrive as
            // null.
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaBeam, typeof(Beam), typeof(PolyBeam));
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            base.RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaBeam);
            // The curve output sits between the beam output and the base part outputs.
            pManager.AddCurveParameter(ParamInfos.Curve.Name, ParamInfos.Curve.NickName, ParamInfos.Curve.Description, GH_ParamAccess.tree);
            base.RegisterOutputParams(pManager);
        }

        /// <summary>
        /// One curve is added for each Beam or PolyBeam; nulls add nothing, so the curve list can
        /// be shorter than the object list.
        /// </summary>
        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var crvs = new List<Curve>();
            foreach (var o in objects)
            {
                if(o is Beam)
                {
                    var beam = o as Beam;
                    // A beam becomes a straight line from its start point to its end point,
                    // converted to Rhino coordinates.
                    crvs.Add(new LineCurve(GeometryHelper.GetRhinoPoint(beam.StartPoint), GeometryHelper.GetRhinoPoint(beam.EndPoint)));
                }
                else if(o is PolyBeam)
                {
                    var beam = o as PolyBeam;
                    // A poly beam becomes a polyline through its contour points in their stored
                    // order.
                    crvs.Add(new PolylineCurve(beam.Contour.ContourPoints.Cast<Point>().Select(p => GeometryHelper.GetRhinoPoint(p))));
                }
            }

            DA.SetDataList(ParamInfos.Curve.Name, crvs);
            // The part attribute outputs are filled from the same object list after the curves.
            SolvePartAttributes(DA, objects);
        }

        public override GH_Exposure Exposure
        {
            // Hidden exposure keeps this component off the toolbar.
            get { return GH_Exposure.hidden; }
        }
        protected override Bitmap Icon => Resources.IconOld;
    }
}
