/*
 * Item parameter: a floating Tekla model-object parameter built with Brep as its only type and
 * shown with the item icon.
 */
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaItemParam: TeklaModelObjectFloatingParam
    {
        public TeklaItemParam() :
            base(ParamInfos.ItemParam,
            typeof(Brep))
        { }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamItem;
            }
        }
    }
}
