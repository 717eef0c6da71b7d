/*
 * Reports each Tekla model object's coordinate system as two Rhino plane lists. One plane is in
 * the current work plane's coordinates; the other is converted to global coordinates through the
 * work plane's transformation matrix. An assembly is replaced by its main part when it has one.
 * With the AlignWithZ input true, which is its default, beam planes swap their Y axis for the
 * cross product of the Y and X axes. That is the negated X×Y normal: for X=(1,0,0) and Y=(0,1,0),
 * the plane's Y becomes (0,0,-1).
 */
using System.Collections.Generic;
using System.Drawing;
using Grasshopper.Kernel;
using AllaTo.Types;
using Rhino.Geometry;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using Point = Tekla.Structures.Geometry3d.Point;

namespace AllaTo.Components
{
    public class GetCoordinateSystemComponent : DeconstructModelObjectBaseComponent
    {
        public GetCoordinateSystemComponent() : base(Tools.ParamInfos.GetCoordinateSystemComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            RegisterModelObjectInputParam(pManager, Tools.ParamInfos.TeklaModelObject);

            base.RegisterInputParams(pManager);

            pManager.AddBooleanParameter(Tools.ParamInfos.AlignWithZ.Name, Tools.ParamInfos.AlignWithZ.NickName,
                Tools.ParamInfos.AlignWithZ.Description, GH_ParamAccess.item, true);
            // Marking the input optional lets an unconnected input fall back to its default true.
            pManager[pManager.ParamCount - 1].Optional = true;
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddPlaneParameter(Tools.ParamInfos.GlobalPlane.Name, Tools.ParamInfos.GlobalPlane.NickName,
                Tools.ParamInfos.GlobalPlane.Description, GH_ParamAccess.list);
            pManager.AddPlaneParameter(Tools.ParamInfos.LocalPlane.Name, Tools.ParamInfos.LocalPlane.NickName,
                Tools.ParamInfos.LocalPlane.Description, GH_ParamAccess.list);
        }

        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var localCoordinateSystems = new List<Plane>();
            var globalCoordinateSystems = new List<Plane>();

            // If the input provides no data, GetData leaves this initial true in place.
            var alignWithZ = true;
            DA.GetData(Tools.ParamInfos.AlignWithZ.Name, ref alignWithZ);

            for (var i = 0; i < objects.Count; i++)
            {
                var modelObject = objects[i];

                if (modelObject != null && modelObject is Assembly assembly)
                {
                    // An assembly without a main part is used as it is.
                    modelObject = assembly.GetMainPart() ?? modelObject;
                }

                // Only beams get the rotated Y axis. Other objects keep Tekla's Y axis even when
                // AlignWithZ is true.
                bool rotateY = alignWithZ && modelObject is Beam;

                // The transformation is read from a new Model for each object, reflecting the work
                // plane active during the solve.
                var currentTransformation = new Model().GetWorkPlaneHandler().GetCurrentTransformationPlane().TransformationMatrixToGlobal;
                var localCoordinateSystem = modelObject.GetCoordinateSystem();
                // Axes are directions, so each is transformed as a point and then the transformed
                // origin point (0,0,0) is subtracted, which cancels the matrix's translation. The
                // origin itself is transformed directly. For example, with an unrotated work plane
                // shifted by (100,0,0), axis X (1,0,0) maps to (101,0,0) minus (100,0,0), staying
                // (1,0,0).
                var globalCoordinateSystem = new CoordinateSystem
                {
                    Origin = currentTransformation.Transform(localCoordinateSystem.Origin),
                    AxisX = new Vector(currentTransformation.Transform((Point)localCoordinateSystem.AxisX) - currentTransformation.Transform(new Point())),
                    AxisY = new Vector(currentTransformation.Transform((Point)localCoordinateSystem.AxisY) - currentTransformation.Transform(new Point())),
                };

                var rhinoPlaneLocal = GetRhinoPlane(localCoordinateSystem, rotateY);
                var rhinoPlaneGlobal = GetRhinoPlane(globalCoordinateSystem, rotateY);

                localCoordinateSystems.Add(rhinoPlaneLocal);
                globalCoordinateSystems.Add(rhinoPlaneGlobal);
            }

            // Outputs are addressed by name, so these names must match those used at registration.
            DA.SetDataList(Tools.ParamInfos.GlobalPlane.Name, globalCoordinateSystems);
            DA.SetDataList(Tools.ParamInfos.LocalPlane.Name, localCoordinateSystems);
        }

        private Plane GetRhinoPlane(CoordinateSystem coordSys, bool rotateY = false)
        {
            var pt = Tools.GeometryHelper.GetRhinoPoint(coordSys.Origin);
            var vecX = Tools.GeometryHelper.GetRhinoVector(coordSys.AxisX);
            // With rotateY, the plane's Y direction is Cross(AxisY, AxisX) instead of AxisY, while
            // X is unchanged.
            var vecY = Tools.GeometryHelper.GetRhinoVector(rotateY ? Vector.Cross(coordSys.AxisY, coordSys.AxisX) : coordSys.AxisY);

            return new Plane(pt, vecX, vecY);
        }

        public override GH_Exposure Exposure => GH_Exposure.tertiary;

        protected override Bitmap Icon => Properties.Resources.IconGetCoordinateSystem;
    }
}
