// Stand-in for the host SDK: a component's bake adds the geometry of its outputs to the document.
using System;
using System.Collections.Generic;
using Rhino;
using Rhino.DocObjects;
using Rhino.Geometry;
using Grasshopper.Kernel.Types;

namespace Grasshopper.Kernel
{
    public abstract partial class GH_Component
    {
        public virtual void BakeGeometry(RhinoDoc doc, ObjectAttributes att, List<Guid> obj_ids)
        {
            foreach (var p in Params.Output)
                foreach (var g in p.VolatileData.AllData(true))
                    if (g is IGH_GeometricGoo && g.ScriptVariable() is GeometryBase geo) obj_ids.Add(doc.Objects.Add(geo, att));
        }
    }
}
