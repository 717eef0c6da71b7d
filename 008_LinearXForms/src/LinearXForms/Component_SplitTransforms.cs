using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;

namespace LinearXForms
{
  public class Component_SplitTransforms : GH_Component
  {
    public Component_SplitTransforms()
      : base("分割", "分割", "将复合变换分割成碎片。", "变换", "实用")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddTransformParameter("变换", "T", "复合变换", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddTransformParameter("碎片", "F", "组成复合变换的碎片", GH_ParamAccess.list);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      GH_Transform transform = null;
      if (!DA.GetData(0, ref transform))
        return;

      var transforms = new List<GH_Transform>();
      // A compound made of fragments A, B and C yields three outputs that each hold one fragment,
      // namely A, B and C.
      foreach (var tf in transform.CompoundTransforms)
      {
        var new_tf = new GH_Transform();
        new_tf.CompoundTransforms.Add(tf.Duplicate());
        // The fragment list of the new wrapper was changed after construction, so any cached data
        // derived from the empty list is cleared.
        new_tf.ClearCaches();
        transforms.Add(new_tf);
      }

      DA.SetDataList(0, transforms);
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.primary; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{915F8F93-F5D1-4a7b-AECB-C327BAB88FFB}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return XformComponents.Properties.Resources.SplitTransformation_24x24;
      }
    }
  }
}
