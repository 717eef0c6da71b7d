/*
 * Reads Tekla Brep items from the model-object input and outputs a render mesh and a start-to-end
 * line for each one. It then passes the same object list to the inherited part solver, which fills
 * the profile, attribute, position, numbering and deforming outputs.
 */
using System.Collections.Generic;
using Grasshopper.Kernel;
using AllaTo.Tools;
using GH_IO.Serialization;
using Rhino.Geometry;
using Tekla.Structures.Model;
using Mesh = Rhino.Geometry.Mesh;
using Brep = Tekla.Structures.Model.Brep;

namespace AllaTo.Components
{
    public class DeconstructItemComponent : DeconstructPartComponent
    {
        /// <summary>
        /// Setting this to true makes the inherited registration add the deforming-attributes
        /// output, and makes the inherited solver write to it.
        /// </summary>
        public override bool ShowDeformingAttributesOutput => true;

        public DeconstructItemComponent() : base(ParamInfos.DeconstructItemComponent) { }

        protected override void RegisterInputParams(Grasshopper.Kernel.GH_Component.GH_InputParamManager pManager)
        {
            // This is registered before the base inputs, so the item input comes first. The part
            // base appends BooleanPart to the accepted types, so they become {Brep, BooleanPart}.
            RegisterModelObjectInputParam(pManager, ParamInfos.TeklaItem, typeof(Tekla.Structures.Model.Brep));
            base.RegisterInputParams(pManager);
        }

        protected override void RegisterOutputParams(Grasshopper.Kernel.GH_Component.GH_OutputParamManager pManager)
        {
            pManager.AddMeshParameter(ParamInfos.SolidMesh.Name, ParamInfos.SolidMesh.NickName, ParamInfos.SolidMesh.Description, GH_ParamAccess.list);
            pManager.AddLineParameter(ParamInfos.Line.Name, ParamInfos.Line.NickName, ParamInfos.Line.Description, GH_ParamAccess.list);
            base.RegisterOutputParams(pManager);
        }

        protected override void SolveInstance(Grasshopper.Kernel.IGH_DataAccess DA, IList<ModelObject> objects)
        {
            var meshes = new List<Mesh>();
            var lines = new List<Rhino.Geometry.Line>();
            // The foreach casts each element to Brep; null elements pass the cast and reach the
            // else branch.
            foreach (Brep item in objects)
            {
                if (item != null)
                {
                    meshes.Add(item.GetMesh(true));
                    lines.Add(new Rhino.Geometry.Line(item.StartPoint.GetRhinoPoint(), item.EndPoint.GetRhinoPoint()));
                }
                else
                {
                    // These placeholders keep the mesh and line outputs index-aligned with the
                    // input list, one entry per input object.
                    meshes.Add(null);
                    lines.Add(Rhino.Geometry.Line.Unset);
                }
            }

            DA.SetDataList(ParamInfos.SolidMesh.Name, meshes);
            DA.SetDataList(ParamInfos.Line.Name, lines);
            SolvePartAttributes(DA, objects);
        }
        protected override System.Drawing.Bitmap Icon => Properties.Resources.DeconstructItem;
    }
}
