/*
 * Defines a Grasshopper parameter that holds Tekla Position values. It wraps each value in
 * PositionGoo, takes its labels from the descriptor the caller passes in, and returns a fixed
 * component GUID and an icon.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using AllaTo.Properties;
using System;
using System.Drawing;

namespace AllaTo.Types
{
    public class PositionParam : GH_Param<GH_Goo<Tekla.Structures.Model.Position>>
    {
        public PositionParam(IGH_InstanceDescription tag) : base(tag)
        {
        }

        public PositionParam(IGH_InstanceDescription tag, GH_ParamAccess access) : base(tag, access)
        {
        }

        protected override GH_Goo<Tekla.Structures.Model.Position> InstantiateT()
        {
            // Grasshopper calls this whenever it needs an empty item of the parameter's type, for
            // example while reading saved data.
            return new PositionGoo();
        }

        public override Guid ComponentGuid
        {
            // The GUID is built from a constant on every call, so it never changes. Saved files
            // use it to find this param, and changing it would break documents that contain the
            // param.
            get { return new Guid("4be8ead2-02a7-45e6-900f-859ea43f6b49"); }
        }
        protected override System.Drawing.Bitmap Icon
        {
            get { return Resources.IconPosition; }
        }
    }
}
