/*
 * Control-circle parameter: a control-object parameter built with ControlCircle as its type; it
 * keeps the tertiary exposure and sets its own icon.
 */
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaControlCircleParam : TeklaControlObjectParam
    {
        public TeklaControlCircleParam() :
            base(ParamInfos.ControlCircleParam, typeof(ControlCircle))
        { }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamControlCircle;
            }
        }
    }
}
