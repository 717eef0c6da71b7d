/*
 * Hidden component with the old icon that reads Tekla Brep items and outputs each one's
 * start-to-end segment as a Rhino line, along with the shared part outputs from the base class.
 */
using Grasshopper.Kernel;
using System.Collections.Generic;
using System.Drawing;
using AllaTo.Properties;
using AllaTo.Tools;
using Rhino.Geometry;
using Tekla.Structures.Model;
using Brep = Tekla.Structures.Model.Brep;

namespace AllaTo.Components
{
    public class GetItemComponent : GetPartComponent
    {
        public GetItemComponent()
            : base(ParamInfos.GetItemComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // The input only accepts model objects of type Brep, and it is registered before the
            // base inputs.
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaItem, typeof(Brep));

            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            RegisterModelObjectOutputParam(pManager, ParamInfos.TeklaItem);

            pManager.AddLineParameter(ParamInfos.Line.Name, ParamInfos.Line.NickName, ParamInfos.Line.Description,
                GH_ParamAccess.list);
            base.RegisterOutputParams(pManager);
        }


        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var lines = new List<Line>();

            // Objects that are not a Brep add no line, so the line list can be shorter than the
            // object list and lose its one-to-one order with it.
            foreach (var obj in objects)
            {
                if (obj is Brep)
                {
                    var beam = obj as Brep;
                    lines.Add(new Line(beam.StartPoint.GetRhinoPoint(), beam.EndPoint.GetRhinoPoint()));
                }
            }

            DA.SetDataList(ParamInfos.Line.Name, lines);

            // The base class fills the part attribute outputs from the same object list.
            SolvePartAttributes(DA, objects);
        }

        public override GH_Exposure Exposure => GH_Exposure.hidden;

        protected override Bitmap Icon => Resources.IconOld;
    }
}
