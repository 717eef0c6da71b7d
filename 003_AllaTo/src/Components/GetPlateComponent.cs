/*
 * Reads Tekla contour plates and outputs each plate's contour as a closed Rhino polyline, followed
 * by the profile output inherited from GetPartComponent. The plate input, model-object output and
 * boundary output are registered before the base ones, so they come first. The component is hidden
 * from the toolbar.
 */
using AllaTo.Catalog;
using AllaTo.Tools;
using System.Collections.Generic;
using System.Linq;
using ParamInfos = AllaTo.Tools.ParamInfos;
using Rhino.Geometry;
using Tekla.Structures.Model;
using Grasshopper.Kernel;

namespace AllaTo.Components
{
    public class GetPlateComponent : GetPartComponent
    {
        public GetPlateComponent() : base(ParamInfos.GetPlateComponent) { }

        protected override void RegisterInputParams(Grasshopper.Kernel.GH_Component.GH_InputParamManager pManager)
        {
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaPlate, typeof(Tekla.Structures.Model.ContourPlate));
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(Grasshopper.Kernel.GH_Component.GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaPlate);
            pManager.AddCurveParameter(ParamInfos.Boundary.Name, ParamInfos.Boundary.NickName, ParamInfos.Boundary.Description,
                Grasshopper.Kernel.GH_ParamAccess.tree);

            base.RegisterOutputParams(pManager);
        }

        /// <summary>
        /// The main logic for solving an instance.
        /// </summary>
        /// <param name="DA">The data holder.</param>
        /// <param name="objects">The retrieved objects.</param>
        protected override void SolveInstance(Grasshopper.Kernel.IGH_DataAccess DA,
            System.Collections.Generic.IList<Tekla.Structures.Model.ModelObject> objects)
        {
            var curves = new List<PolylineCurve>();
            // The foreach casts every element to ContourPlate and produces one boundary curve per
            // plate, in input order.
            foreach (ContourPlate p in objects)
            {
                // The contour points are converted to Rhino points in their stored order.
                var points = p.Contour.ContourPoints.Cast<global::Tekla.Structures.Geometry3d.Point>().Select(pt => pt.GetRhinoPoint()).ToList();
                var pl = new PolylineCurve(points);
                // An open polyline is closed by repeating its first point. For example, a square
                // given as four corners becomes a five-point curve that ends where it started.
                if (!pl.IsClosed)
                {
                    points.Add(points.First());
                    pl = new PolylineCurve(points);
                }
                curves.Add(pl);
            }

            DA.SetDataList(ParamInfos.Boundary.Name, curves);
            // The profiles are written after the boundaries, from the same object list.
            SolvePartAttributes(DA, objects);
        }

        public override Grasshopper.Kernel.GH_Exposure Exposure => Grasshopper.Kernel.GH_Exposure.hidden;

        protected override System.Drawing.Bitmap Icon => Properties.Resources.IconOld;
    }
}
