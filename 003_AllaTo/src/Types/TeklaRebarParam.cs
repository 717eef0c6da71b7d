/*
 * Rebar parameter: a floating Tekla model-object parameter built with Reinforcement and RebarSet
 * as its types and shown with the reinforcement icon.
 */
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaRebarParam: TeklaModelObjectFloatingParam
    {
        public TeklaRebarParam() :
            base(ParamInfos.RebarParam,
            typeof(Reinforcement), typeof(RebarSet))
        { }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamReinforcement;
            }
        }
    }
}
