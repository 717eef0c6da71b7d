/*
 * Defines a Grasshopper component that reuses the two-point beam base with its concrete-beam
 * parameter description and default attributes, shown in the primary group with its own icon.
 */
using Grasshopper.Kernel;
using AllaTo.Tools;
using System.Drawing;
using AllaTo.Properties;

namespace AllaTo.Components
{
    public class CreateConcreteBeam2PtComponent : CreateBeam2PtBaseComponent
    {

        public CreateConcreteBeam2PtComponent()
            : base(AllaTo.Tools.ParamInfos.CreateConcreteBeam2PtComponent, DefaultAttributes.ConcreteBeam)
        {

        }

        public override GH_Exposure Exposure => GH_Exposure.primary;

        protected override System.Drawing.Bitmap Icon => Resources.ConcreteBeam2Pt;
    }
}
