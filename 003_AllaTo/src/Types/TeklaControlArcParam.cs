/*
 * Control-arc parameter: a control-object parameter built with ControlArc as its type; it keeps
 * the tertiary exposure and sets its own icon.
 */
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaControlArcParam: TeklaControlObjectParam
    {
        public TeklaControlArcParam() :
            base(ParamInfos.ControlArcParam, typeof(ControlArc))
        { }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamControlArc;
            }
        }
    }
}
