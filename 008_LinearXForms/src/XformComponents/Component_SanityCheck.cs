/*
 * Passes a list of geometry through transforms that GH_SanityXForm builds from the union bounding
 * box of all items. Each item is output once after MakeSane, and again after MakeInsane has been
 * applied on top of that result. A single transform object serves every item, so all items are
 * moved alike. When CreateSanityXForms returns false, only a remark is shown and nothing is
 * output.
 */
using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Geometry;
using Grasshopper.Kernel.Types;
using Rhino.Geometry;

namespace XformComponents
{
  public class Component_SanityCheck : GH_Component
  {
    public Component_SanityCheck()
      : base("理智变换", "MWHAHAHA!!", "应用一个理智变换到遥 远 的、极小的或庞大的的几何体上", "变换", "欧式几何")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "欲变换的几何体", GH_ParamAccess.list);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddGeometryParameter("几何体", "G", "理智几何体", GH_ParamAccess.list);
      pManager.AddGeometryParameter("发疯体", "W", "已恢复失智的几何体", GH_ParamAccess.list);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var geometry = new List<IGH_GeometricGoo>();
      if (!DA.GetDataList(0, geometry)) return;
      // An empty list ends the solve, because geometry[0] seeds the union box.
      if (geometry.Count == 0) return;

      //Calculate the boundingbox of all geometry
      var bbox = geometry[0].Boundingbox;
      for (int i = 1; i < geometry.Count; i++)
        bbox.Union(geometry[i].Boundingbox);

      //Create transformation
      var xform = new GH_SanityXForm();
      if (xform.CreateSanityXForms(bbox))
      {
        var sane = new List<IGH_GeometricGoo>(geometry.Count);
        var insane = new List<IGH_GeometricGoo>(geometry.Count);

        //Apply transformation
        for (int i = 0; i < geometry.Count; i++)
        {
          // Working on a duplicate leaves the input items unchanged.
          var shade = geometry[i].DuplicateGeometry();
          xform.MakeSane(ref shade);
          // The sane result is duplicated because shade is transformed again by MakeInsane, so W
          // holds MakeInsane applied to the output of MakeSane.
          sane.Add(shade.DuplicateGeometry());
          xform.MakeInsane(ref shade);
          insane.Add(shade.DuplicateGeometry());
        }

        //Return values...
        DA.SetDataList(0, sane);
        DA.SetDataList(1, insane);
      }
      else // Geometry is sane!
        AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "几何体被认为已经是理智的");
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.hidden; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{03B3DB66-D7E8-4d2d-BC0C-122913317254}"); }
    }
  }
}
