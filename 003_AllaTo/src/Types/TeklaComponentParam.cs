/*
 * Component parameter: a floating Tekla model-object parameter built with BaseComponent as its
 * only type and shown with the component icon.
 */
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaComponentParam : TeklaModelObjectFloatingParam
    {
        public TeklaComponentParam() :
            base(ParamInfos.ComponentParam,
            typeof(BaseComponent))
        { }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamComponent;
            }
        }
    }
}
