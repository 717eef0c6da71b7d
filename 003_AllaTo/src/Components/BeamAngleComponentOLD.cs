/*
 * Computes a beam rotation angle in degrees from a beam axis vector and an optional up vector. The
 * axis is normalised, and a reference direction perpendicular to it is built from world Z, or from
 * world X when the axis is nearly vertical. The up vector is projected onto the plane normal to
 * the axis. The angle from the reference direction to the projected up vector is measured in that
 * plane and output.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Utility;
using AllaTo.Tools;
using Rhino.Geometry;
using Tekla.Structures.Model;
using Rhino;
using AllaTo.Types;

namespace AllaTo.Components
{
    public class BeamAngleComponentOLD : TeklaComponentBase
    {
        public BeamAngleComponentOLD() : base(ParamInfos.BeamRotationComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddVectorParameter(ParamInfos.BeamAxis.Name, ParamInfos.BeamAxis.NickName, ParamInfos.BeamAxis.Description, GH_ParamAccess.item);
            pManager.AddVectorParameter(ParamInfos.OrientationUpVector.Name, ParamInfos.OrientationUpVector.NickName, ParamInfos.OrientationUpVector.Description, GH_ParamAccess.item, Vector3d.ZAxis);
            // Together with the world Z default given above, this lets the up vector be left
            // unconnected.
            pManager[pManager.ParamCount - 1].Optional = true;
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddNumberParameter(ParamInfos.BeamRotationAngle.Name, ParamInfos.BeamRotationAngle.NickName, ParamInfos.BeamRotationAngle.Description, GH_ParamAccess.item);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Vector3d axis = Vector3d.Unset;
            Vector3d upDirection = Vector3d.Unset;

            // The axis is required: without it the component returns and writes no output.
            if (!DA.GetData(ParamInfos.BeamAxis.Name, ref axis))
                return;
            DA.GetData(ParamInfos.OrientationUpVector.Name, ref upDirection);

            axis.Unitize();

            var projectionVector = Vector3d.ZAxis;
            projectionVector.Unitize();

            // A dot product above 0.999998 means the axis lies within about 0.11 degrees of ±Z,
            // where the cross product below would be nearly zero. World X is used as the reference
            // instead.
            if (Math.Abs(projectionVector * axis) > 0.999998)
                projectionVector = Vector3d.XAxis;

            // For a unit axis a, (a × p) × a equals p − a(a·p), the part of p perpendicular to the
            // axis. For a horizontal axis this is world Z itself, so an up vector of Z gives 0
            // degrees.
            Vector3d zeroRotationVector = Vector3d.CrossProduct(Vector3d.CrossProduct(axis, projectionVector), axis); //Vector that would give a zero angle

            Transform projectionToUpperplane = Transform.PlanarProjection(new Plane(new Point3d(0, 0, 0), axis));
            Vector3d upDirectionProjected = new Vector3d(upDirection);
            upDirectionProjected.Transform(projectionToUpperplane);
            // Measuring in a plane whose normal is the axis fixes the sense of rotation about the
            // axis, and the radians are converted to degrees.
            double angle = Vector3d.VectorAngle(zeroRotationVector, upDirectionProjected, new Plane(new Point3d(0, 0, 0), axis)) * 180 / Math.PI;

            DA.SetData(ParamInfos.BeamRotationAngle.Name, angle);
        }

        public override GH_Exposure Exposure { get => GH_Exposure.hidden; }

        protected override System.Drawing.Bitmap Icon
        {
            get { return AllaTo.Properties.Resources.IconOld; }
        }
    }
}
