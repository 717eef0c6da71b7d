/*
 * Supplies the shared output and input-building steps for components that place objects at points,
 * either as plain control points or as beams standing on those points. Each public GetSolverInput
 * overload first writes the points to the Point output as Rhino points, then hands the Tekla
 * points to the private overload. The private overload builds a PointSolverInput or a
 * PointBeamSolverInput. It also compares the requested PointType with the one from the previous
 * call and calls DeleteObjects(true, false) when they differ. Removing the component from the
 * document calls DeleteObjects as well.
 */
using Grasshopper.Kernel;
using AllaTo.Properties;
using AllaTo.Tools;
using Rhino.Geometry;
using Tekla.Structures.Geometry3d;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel.Types;
namespace AllaTo.Components
{
    /// <summary>
    /// Creates Tekla ControlPoint objects.
    /// </summary>
    public abstract class CreatePointBaseComponent : CreateModelObjectComponent
    {
        #region Nested Types

        public enum PointType
        {
            ControlPoint,
            BeamPoint
        }
        #endregion

        #region Fields
        /// <summary>
        /// PointType from the previous GetSolverInput call; it starts at ControlPoint (the enum's
        /// zero value), so the first BeamPoint request already counts as a change.
        /// </summary>
        private PointType _lastType;
        #endregion

        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        public CreatePointBaseComponent(GH_InstanceDescription info) : base(info) { }
        #endregion

        /// <summary>
        /// Objects this component created are deleted before the base class handles the removal.
        /// </summary>
        public override void RemovedFromDocument(GH_Document document)
        {
            DeleteObjects(true, false);
            base.RemovedFromDocument(document);
        }

        #region RegisterInputParams
        protected override void RegisterInputParams(GH_Component.GH_InputParamManager pManager)
        {
            base.RegisterInputParams(pManager);
        }
        #endregion

        #region RegisterOutputParams
        protected override void RegisterOutputParams(GH_Component.GH_OutputParamManager pManager)
        {
            // Registered before the base outputs, so Point comes ahead of them in the output list.
            pManager.AddPointParameter(ParamInfos.Point.Name, ParamInfos.Point.NickName, ParamInfos.Point.Description, GH_ParamAccess.tree);

            base.RegisterOutputParams(pManager);
        }
        #endregion

        #region Methods
        protected ISolverInput GetSolverInput(IGH_DataAccess DA, IEnumerable<GH_Point> ghPoints,
                                                IList<Tekla.Structures.Geometry3d.Point> tsPoints, PointType pointType = PointType.ControlPoint)

        {
            DA.SetDataList(ParamInfos.Point.Name, ghPoints); // Set in Main and not in UpdateUI for speed.
            return GetSolverInput(DA, tsPoints, pointType);
        }

        protected ISolverInput GetSolverInput(IGH_DataAccess DA, IEnumerable<GH_Goo<Tekla.Structures.Geometry3d.Point>> tsGooPoints, PointType pointType = PointType.ControlPoint)
        {
            // Null goo entries are dropped here, so the Point output and the solver input are
            // built from the same non-null points.
            var tsPoints = tsGooPoints
                 .Where(p => p != null)
                 .Select(p => { return p.Value; })
                 .ToList();

            var points = tsPoints
                .Select(p => { return GeometryHelper.GetRhinoPoint(p); })
                .ToList();

            DA.SetDataList(ParamInfos.Point.Name, points); // Set in Main and not in UpdateUI for speed.

            // The Point output has already been set at this point, so an empty input leaves the
            // output empty, raises a warning and yields no solver input.
            if (tsPoints == null || !tsPoints.Any())
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "No points in input");
                return null;
            }
            return GetSolverInput(DA, tsPoints, pointType);
        }


        private ISolverInput GetSolverInput(IGH_DataAccess DA, IList<Tekla.Structures.Geometry3d.Point> points, PointType pointType = PointType.ControlPoint)
        {
            ISolverInput rc = null;
            switch (pointType)
            {
                case PointType.ControlPoint:
                    rc = new PointSolverInput() { Points = points };
                    break;
                case PointType.BeamPoint:
                    // Beam height is fixed at 200 here; GetProfile turns it into the profile
                    // string "200*200", the only entry in Profiles.
                    double height = 200;
                    string profile = GetProfile(height);

                    rc = new PointBeamSolverInput() { Points = points, Height = height, Profiles = new string[] { profile } };
                    break;
            }
            // Switching between control points and beam points deletes the objects made under the
            // previous type before the new input is returned.
            if (pointType != _lastType)
            {
                DeleteObjects(true, false);
            }
            _lastType = pointType;
            return rc;
        }

        /// <summary>
        /// Builds a square profile string from one size, e.g. 200 gives "200*200".
        /// </summary>
        private string GetProfile(double size, string NodeType = null)
        {
            return size + "*" + size;
        }
        #endregion
    }
}
