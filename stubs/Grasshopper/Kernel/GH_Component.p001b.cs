// Stand-in for the host SDK: baking (writing a component's geometry into the geometry library's document).
using System;
using System.Collections.Generic;
using System.Linq;
using Rhino;
using Rhino.DocObjects;

namespace Grasshopper.Kernel
{
    public partial interface IGH_BakeAwareData
    {
        bool BakeGeometry(RhinoDoc doc, ObjectAttributes att, out Guid obj_guid);
    }

    public abstract partial class GH_Component
    {
        /// <summary>Bakes every output item that can bake itself and collects the new object ids.</summary>
        public virtual void BakeGeometry(RhinoDoc doc, ObjectAttributes att, List<Guid> obj_ids)
        {
            foreach (var item in Params.Output.SelectMany(p => p.VolatileData.AllData(true)).OfType<IGH_BakeAwareData>())
                if (item.BakeGeometry(doc, att, out var id)) obj_ids.Add(id);
        }
    }
}
