/*
 * Control-line parameter: a control-object parameter built with ControlLine as its type; it keeps
 * the tertiary exposure and sets its own icon.
 */
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaControlLineParam: TeklaControlObjectParam
    {
        public TeklaControlLineParam() :
            base(ParamInfos.ControlLineParam, typeof(ControlLine))
        { }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamControlLine;
            }
        }
    }
}
