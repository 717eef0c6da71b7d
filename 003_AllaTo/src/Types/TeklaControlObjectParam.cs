/*
 * Intermediate base for control-object parameters. It passes a description and the allowed Tekla
 * types to the floating parameter, places subclasses in the tertiary toolbar group and gives a
 * default control-object icon.
 */
using System;
using System.Drawing;
using Grasshopper.Kernel;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaControlObjectParam: TeklaModelObjectFloatingParam
    {
        public TeklaControlObjectParam(GH_InstanceDescription tag, params Type[] types) :
            base(tag, types)
        { }
        public override GH_Exposure Exposure
        {
            get
            {
                return GH_Exposure.tertiary;
            }
        }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamControlObject;
            }
        }
    }
}
