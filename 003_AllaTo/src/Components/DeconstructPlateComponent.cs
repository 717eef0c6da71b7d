/*
 * Reads contour plates and outputs each one's outline as a closed polyline and, optionally, its
 * plate type. The remaining part attributes are handed to the base class's SolvePartAttributes.
 * The plate type output is only filled when something is wired to it, and its description changes
 * to say so.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grasshopper.Kernel;
using AllaTo.Properties;
using AllaTo.Tools;
using Grasshopper.Kernel.Parameters;
using Rhino.Geometry;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
//using Plane = Tekla.Structures.Geometry3d.Plane;
using Point = Tekla.Structures.Geometry3d.Point;
using Vector = Tekla.Structures.Geometry3d.Vector;

namespace AllaTo.Components
{
    public class DeconstructPlateComponent : DeconstructPartComponent
    {
        protected override Bitmap Icon => Resources.DeconstructPlate;

        private IGH_Param _plateTypeParam;

        public DeconstructPlateComponent()
            : base(ParamInfos.DeconstructPlateComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // The plate input is registered before the inputs added by the base class, so it comes
            // first.
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaPlateInput, typeof(ContourPlate));

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddCurveParameter(ParamInfos.Boundary.Name, ParamInfos.Boundary.NickName,
                ParamInfos.Boundary.Description, GH_ParamAccess.item);

            base.RegisterOutputParams(pManager);

            // The parameter is kept in a field so SolveInstance can check its recipients and
            // rewrite its description on every solution.
            _plateTypeParam = new Param_String
            {
                Name = ParamInfos.PlateType.Name,
                NickName = ParamInfos.PlateType.NickName,
                Description = ParamInfos.PlateType.Description,
                Access = GH_ParamAccess.item
            };

            pManager.AddParameter(_plateTypeParam);
        }

        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var outBoundaries = new List<PolylineCurve>();
            var plateTypes = new List<string>();

            // Without downstream recipients the plate type strings are not collected. The output's
            // description then switches to the text telling the user to connect it.
            bool plateTypeOutputHasConnections = _plateTypeParam.Recipients.Any();
            _plateTypeParam.Description = plateTypeOutputHasConnections
                ? ParamInfos.PlateType.Description
                : ParamInfos.ConnectOutputToShowValue.Description;

            foreach (ContourPlate item in objects)
            {
                if (item != null)
                {
                    // Converts each Tekla contour point to a Rhino point in contour order.
                    var contour = item.Contour.ContourPoints.Cast<Point>().Select(p => p.GetRhinoPoint()).ToList();

                    var plateContour = new PolylineCurve(contour);

                    // The contour is closed by appending its first point again. Example: four
                    // corner points give a five-vertex polyline whose last vertex equals the
                    // first.
                    if (!plateContour.IsClosed)
                    {
                        contour.Add(contour.First());
                        plateContour = new PolylineCurve(contour);
                    }

                    outBoundaries.Add(plateContour);

                    if (plateTypeOutputHasConnections)
                    {
                        plateTypes.Add(item.Type.ToString());
                    }
                }
                else
                {
                    // A null plate adds a null to both lists, which keeps a placeholder at that
                    // position.
                    outBoundaries.Add(null);
                    plateTypes.Add(null);
                }
            }

            DA.SetDataList(ParamInfos.Boundary.Name, outBoundaries);

            DA.SetDataList(ParamInfos.PlateType.Name, plateTypes);

            // Called last, so the shared part outputs are filled from the same object list.
            SolvePartAttributes(DA, objects);
        }
    }
}
