/*
 * Marks a Tekla model-object parameter as floating by setting the _isFloatingParam flag. The
 * parameterless form uses the general model-object description and passes no types, so the types
 * array is empty.
 */
using System;
using System.Drawing;
using Tekla.Structures.Model;
using AllaTo.Tools;
using Grasshopper.Kernel;

namespace AllaTo.Types
{
    public class TeklaModelObjectFloatingParam: TeklaModelObjectParam
    {
        public TeklaModelObjectFloatingParam() :
            this(ParamInfos.ModelObjectParam)
        { }
        public TeklaModelObjectFloatingParam(GH_InstanceDescription tag, params Type[] types)
            :
            base(tag, types)
        {
            _isFloatingParam = true;
        }

        protected override Bitmap Icon
        {
            get
            {
                return Properties.Resources.ParamModelObject;
            }
        }
    }
}
