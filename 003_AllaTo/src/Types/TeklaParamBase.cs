/*
 * Abstract base for persistent Grasshopper parameters holding GH_Goo<T>. The component id comes
 * from VersionSpecificConstants, looked up by the concrete runtime type, so subclasses do not
 * override it.
 */
using System;
using Grasshopper;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Parameters;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Special;
using Grasshopper.GUI.Canvas;
using Tekla.Structures.Model.UI;
using Tekla.Structures.Model;
using AllaTo.Tools;
using Tekla.Structures.Geometry3d;
using Rhino.Geometry;

namespace AllaTo.Types
{
    public abstract class TeklaParamBase<T> : GH_PersistentParam<GH_Goo<T>>
    {
        public TeklaParamBase(GH_InstanceDescription tag) : base(tag) { }
        public override Guid ComponentGuid
        {
            get { return VersionSpecificConstants.GetGuid(this.GetType()); }
        }
    }
}
