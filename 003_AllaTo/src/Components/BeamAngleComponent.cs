/*
 * Turns a beam axis and an optional up vector (world Z by default) into a rotation angle in
 * degrees around that axis. The up vector is projected onto the plane normal to the beam axis. It
 * is then measured against a default local X axis, which is the world Z direction, or world -X
 * when the beam is vertical, with its axial part removed. For example, a beam along world X with
 * up vector Z gives 0.
 */
using Grasshopper.Kernel;
using AllaTo.Tools;
using AllaTo.Types;
using Rhino.Geometry;
using System;
using System.Linq;

namespace AllaTo.Components
{
  public class BeamAngleComponent : TeklaComponentBase
  {
    public override GH_Exposure Exposure
    {
      get
      {
        return GH_Exposure.quarternary;
      }
    }

    public BeamAngleComponent()
      : base(ParamInfos.BeamRotationComponent)
    { }

    #region GH IO methods

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddVectorParameter(ParamInfos.BeamAxis.Name, ParamInfos.BeamAxis.NickName, ParamInfos.BeamAxis.Description, GH_ParamAccess.item);
      pManager.AddVectorParameter(ParamInfos.OrientationUpVector.Name, ParamInfos.OrientationUpVector.NickName, ParamInfos.OrientationUpVector.Description, GH_ParamAccess.item, Vector3d.ZAxis);
      pManager.Last().Optional = true;
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddNumberParameter(ParamInfos.BeamRotationAngle.Name, ParamInfos.BeamRotationAngle.NickName, ParamInfos.BeamRotationAngle.Description, GH_ParamAccess.item);
    }

    #endregion

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      Vector3d beamAxis = Vector3d.Unset;
      Vector3d upVector = Vector3d.Unset;

      // Without a beam axis the component outputs nothing; the up vector keeps its registered
      // default when left unconnected.
      if (!DA.GetData(ParamInfos.BeamAxis.Name, ref beamAxis))
        return;

      DA.GetData(ParamInfos.OrientationUpVector.Name, ref upVector);

      beamAxis.Unitize();

      var defaultReferenceAxis = Vector3d.ZAxis;
      defaultReferenceAxis.Unitize();
      // The dot product of two unit vectors near ±1 means they are parallel; the cross products
      // below would then be near zero and give no usable reference direction.
      if (Math.Abs(defaultReferenceAxis * beamAxis) > 0.999998)
        defaultReferenceAxis = -Vector3d.XAxis; // The world ZAxis is parallel to the BeamAxis -> use OppositeXAxis as Default

      // (a × r) × a equals r minus its component along a, for unit a; for axis X and reference Z
      // this yields Z.
      var defaultLocalXAxis = Vector3d.CrossProduct(Vector3d.CrossProduct(beamAxis, defaultReferenceAxis), beamAxis);
      // Projecting onto the plane through the origin with the beam axis as normal removes the up
      // vector's axial part.
      var normalVectorTransform = Transform.PlanarProjection(new Plane(new Point3d(), beamAxis));
      var transformedUpVector = new Vector3d(upVector);
      transformedUpVector.Transform(normalVectorTransform);
      // Measuring in that plane takes the direction of the turn into account, so the radian result
      // converts to degrees across a full turn rather than only 0–180.
      var angle = Vector3d.VectorAngle(defaultLocalXAxis, transformedUpVector, new Plane(new Point3d(), beamAxis)) * 180 / Math.PI;

      DA.SetData(ParamInfos.BeamRotationAngle.Name, angle);
    }

    #region Properties

    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return Properties.Resources.IconBeamAngle;
      }
    }

    #endregion
  }
}
