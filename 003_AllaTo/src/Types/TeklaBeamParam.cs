/*
 * Beam parameter: a floating Tekla model-object parameter built with Beam and PolyBeam as its
 * types and shown with the beam icon.
 */
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaBeamParam: TeklaModelObjectFloatingParam
    {
        public TeklaBeamParam() :
            base(ParamInfos.BeamParam,
            typeof(Beam), typeof(PolyBeam))
        { }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamBeam;
            }
        }
    }
}
