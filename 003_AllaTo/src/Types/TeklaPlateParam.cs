/*
 * Plate parameter: a floating Tekla model-object parameter built with ContourPlate as its only
 * type and shown with the plate icon.
 */
using System.Drawing;
using AllaTo.Tools;
using Tekla.Structures.Model;

namespace AllaTo.Types
{
    public class TeklaPlateParam: TeklaModelObjectFloatingParam
    {
        public TeklaPlateParam() :
            base(ParamInfos.PlateParam,
            typeof(ContourPlate))
        { }
        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamPlate;
            }
        }
    }
}
