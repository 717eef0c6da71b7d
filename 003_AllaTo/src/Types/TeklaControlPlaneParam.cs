/*
 * Control-plane parameter: a control-object parameter built with ControlPlane as its type; it
 * keeps the tertiary exposure and sets its own icon.
 */
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaControlPlaneParam : TeklaControlObjectParam
    {
        public TeklaControlPlaneParam() :
            base(ParamInfos.ControlPlaneParam, typeof(ControlPlane))
        { }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamControlPlane;
            }
        }
    }
}
