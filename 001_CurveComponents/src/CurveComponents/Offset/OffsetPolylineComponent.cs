/*
 * Offsets a closed 2D polyline by a distance and returns the resulting loops, each flagged valid
 * or not. The steps run in a fixed order. OffsetShape cleans the input and builds miter vertices,
 * then the raw chain is shattered at self-crossings, graded against the outline, and walked into
 * loops. Each solve's chains are kept for baking.
 */
using System;
using System.Collections.Generic;
using Grasshopper;
using Grasshopper.Kernel;
using Rhino;
using Rhino.Geometry;
using Rhino.Collections;
using Rhino.DocObjects;
using Rhino.Display;

namespace CurveComponents.Offset
{
    public class OffsetPolylineComponent : GH_Component
    {
        /// <summary>
        /// Holds the chains of the current solution; BeforeSolveInstance clears it and BakeGeometry
        /// draws it.
        /// </summary>
        private List<EdgeChain> _chains = new List<EdgeChain>();

        public OffsetPolylineComponent() : base("偏移多重曲线", "OP", "偏移2D多重直线", "曲线", "Util") { }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            pManager.AddCurveParameter("多重直线","P","要偏移的多重直线", GH_ParamAccess.item);
            pManager.AddNumberParameter("距离", "D", "偏移距离", GH_ParamAccess.item, 1.0);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter("偏移","O","偏移结果", GH_ParamAccess.list);
            pManager.AddBooleanParameter("有效", "V", "偏移有效性", GH_ParamAccess.list);
        }

        protected override void SolveInstance(IGH_DataAccess DA)
        {
            Curve crv = null;
            if (!DA.GetData(0, ref crv)) return;

            double distance = 0;
            if (!DA.GetData(1, ref distance)) return;

            Polyline pl;
            if (!crv.TryGetPolyline(out pl))
            {
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "偏移的曲线必须为多重直线");
                return;
            }

            List<string> buildMessages;
            // The constructor edits pl in place by flattening Z, removing near-zero segments and
            // closing it. It throws ArgumentException when too few vertices remain.
            // ComputeValidity later measures against this fixed pl.
            var shape = new OffsetShape(pl, out buildMessages);
            foreach (var message in buildMessages) AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, message);

            var chain = shape.CreateOffsetChain(distance);
            // Shattering comes before grading so that the new pieces, which inherit Unset, are
            // graded individually.
            chain.ShatterSegments();
            chain.ComputeValidity(pl, distance);
            _chains.Add(chain);

            var subChains = chain.FindLoops();
            
            var polylines = new List<Polyline>();
            var validity = new List<bool>();
            foreach (var subChain in subChains)
            {
                polylines.Add(subChain.ToPolyline());
                // A loop is valid only when every one of its edges is graded Valid.
                validity.Add(!subChain.ContainsInvalidEdges);
            }
            DA.SetDataList(0, polylines);
            DA.SetDataList(1, validity);
        }

        protected override void BeforeSolveInstance()
        {
            _chains.Clear();
        }

        public override void BakeGeometry(RhinoDoc doc, ObjectAttributes att, List<Guid> obj_ids)
        {
            foreach (var chain in _chains)
                chain.AddToRhino();

            base.BakeGeometry(doc, att, obj_ids);
        }

        public override GH_Exposure Exposure => GH_Exposure.hidden;

        public override Guid ComponentGuid => new Guid("{E2C6CAB3-91EA-4C01-900C-646642D3E436}");
    }
}
