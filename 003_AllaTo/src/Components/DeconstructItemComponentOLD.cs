/*
 * Outputs the solid mesh and the start-to-end line for each Tekla Brep item, then passes the same
 * objects to the part-attribute outputs of DeconstructPartComponent. Geometry outputs are
 * registered ahead of the base outputs. The lists stay index-aligned with the input objects.
 */
using System.Collections.Generic;
using Grasshopper.Kernel;
using AllaTo.Tools;
using Rhino.Geometry;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Model;
//using GH_IO.Types;
using AllaTo.Types;

namespace AllaTo.Components
{
    public class DeconstructItemComponentOLD : DeconstructPartComponent
    {
        public DeconstructItemComponentOLD() : base(ParamInfos.DeconstructItemComponent)
        {
        }

        protected override void RegisterInputParams(GH_InputParamManager pManager)
        {
            // Restricts the input to Tekla Brep model objects; other model types are rejected by
            // the parameter.
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaItem, typeof(Tekla.Structures.Model.Brep));
            base.RegisterInputParams(pManager);
        }
        protected override void RegisterOutputParams(GH_OutputParamManager pManager)
        {
            pManager.AddMeshParameter(ParamInfos.SolidMesh.Name, ParamInfos.SolidMesh.NickName, ParamInfos.SolidMesh.Description, GH_ParamAccess.list);
            pManager.AddLineParameter(ParamInfos.Line.Name, ParamInfos.Line.NickName, ParamInfos.Line.Description, GH_ParamAccess.list);
            base.RegisterOutputParams(pManager);
        }

        protected override void SolveInstance(IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var meshes = new List<Mesh>();
            var lines = new List<Line>();
            // The foreach casts each ModelObject to a Tekla Brep, so an object of another type
            // would throw here.
            foreach (Tekla.Structures.Model.Brep obj in objects)
            {
                if (obj != null)
                {
                    meshes.Add(GeometryTekla2Rhino.GetMesh(obj, true));
                    lines.Add(new Line(GeometryHelper.GetRhinoPoint(obj.StartPoint), GeometryHelper.GetRhinoPoint(obj.EndPoint)));
                }
                else
                {
                    // Null and Line.Unset placeholders keep both output lists the same length as
                    // the input, so index i still matches input i.
                    meshes.Add(null);
                    lines.Add(Line.Unset);
                }
            }
            DA.SetDataList(ParamInfos.SolidMesh.Name, meshes);
            DA.SetDataList(ParamInfos.Line.Name, lines);

            // Attribute outputs are filled after the geometry, from the same object list including
            // any null entries.
            SolvePartAttributes(DA, objects);
        }

        public override GH_Exposure Exposure { get => GH_Exposure.hidden; }

        protected override System.Drawing.Bitmap Icon
        {
            get { return AllaTo.Properties.Resources.IconOld; }
        }
    }
}
