/*
 * Control-point parameter: a control-object parameter built with ControlPoint as its type; it
 * keeps the tertiary exposure and sets its own icon.
 */
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaControlPointParam : TeklaControlObjectParam
    {
        public TeklaControlPointParam() :
            base(ParamInfos.ControlPointParam, typeof(ControlPoint))
        { }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamControlPoint;
            }
        }
    }
}
