/*
 * Control-polycurve parameter: a control-object parameter built with ControlPolycurve as its type;
 * it keeps the tertiary exposure and sets its own icon.
 */
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaControlPolycurveParam: TeklaControlObjectParam
    {
        public TeklaControlPolycurveParam()
            : base(ParamInfos.ControlPolycurveParam, typeof(ControlPolycurve))
        { }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamControlPolycurve;
            }
        }
    }
}
