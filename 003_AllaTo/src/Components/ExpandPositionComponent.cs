/*
 * Unpacks one Tekla Position into three text outputs and three number outputs. The plane, rotation
 * and depth settings are written with ToString, and their offsets are written as numbers. Outputs
 * are filled by name, so the order of the SetData calls need not match the plane, offset,
 * rotation, offset, depth, offset order used at registration. An empty input leaves every output
 * unset.
 */
using AllaTo.Tools;
using AllaTo.Types;
using System.Drawing;
using Grasshopper.Kernel;
using Tekla.Structures.Model;

namespace AllaTo.Components
{
    public class ExpandPositionComponent : TeklaComponentBase
    {
        public ExpandPositionComponent() : base(ParamInfos.ExpandPositionComponent) { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // A custom parameter whose goo wraps a Tekla Position.
            pManager.AddParameter(new PositionParam(ParamInfos.Position));
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddTextParameter(ParamInfos.PositionPlane.Name, ParamInfos.PositionPlane.NickName, ParamInfos.PositionPlane.Description);
            pManager.AddNumberParameter(ParamInfos.PositionPlaneOffset.Name, ParamInfos.PositionPlaneOffset.NickName, ParamInfos.PositionPlaneOffset.Description);
            pManager.AddTextParameter(ParamInfos.PositionRotation.Name, ParamInfos.PositionRotation.NickName, ParamInfos.PositionRotation.Description);
            pManager.AddNumberParameter(ParamInfos.PositionRotationOffset.Name, ParamInfos.PositionRotationOffset.NickName, ParamInfos.PositionRotationOffset.Description);
            pManager.AddTextParameter(ParamInfos.PositionDepth.Name, ParamInfos.PositionDepth.NickName, ParamInfos.PositionDepth.Description);
            pManager.AddNumberParameter(ParamInfos.PositionDepthOffset.Name, ParamInfos.PositionDepthOffset.NickName, ParamInfos.PositionDepthOffset.Description);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            PositionGoo positionGoo = null;
            // Returns without output when no position is supplied.
            if (!DA.GetData(ParamInfos.Position.Name, ref positionGoo)) return;

            Position position = positionGoo.Value;

            // The three settings become text through ToString.
            DA.SetData(ParamInfos.PositionPlane.Name, position.Plane.ToString());
            DA.SetData(ParamInfos.PositionRotation.Name, position.Rotation.ToString());
            DA.SetData(ParamInfos.PositionDepth.Name, position.Depth.ToString());
            // The offsets are written as raw numbers.
            DA.SetData(ParamInfos.PositionPlaneOffset.Name, position.PlaneOffset);
            DA.SetData(ParamInfos.PositionRotationOffset.Name, position.RotationOffset);
            DA.SetData(ParamInfos.PositionDepthOffset.Name, position.DepthOffset);
        }

        public override GH_Exposure Exposure => GH_Exposure.secondary;

        protected override Bitmap Icon => Properties.Resources.IconExpandPosition;
    }
}
