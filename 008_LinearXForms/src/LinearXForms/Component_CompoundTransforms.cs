/*
 * Joins a list of transforms into one compound transform. Every input can already hold several
 * fragments in its CompoundTransforms list. The loops append those fragments in input order, and
 * then the input order again decides the order of fragments within each input. The result is a
 * single flattened GH_Transform.
 */
using System;
using System.Collections.Generic;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Grasshopper.Kernel.Types;
using Grasshopper.Kernel.Types.Transforms;

namespace LinearXForms
{
  public class Component_CompoundTransforms : GH_Component
  {
    public Component_CompoundTransforms()
      : base("复合", "Comp", "复合两个变换。", "变换", "实用")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddTransformParameter("变换", "T", "要复合的变换", GH_ParamAccess.list);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddTransformParameter("复合", "X", "复合变换", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      var transforms = new List<GH_Transform>();
      if (!DA.GetDataList(0, transforms))
        return;

      var transform = new GH_Transform();

      // For example, inputs [A] and [B, C] give one transform whose fragments are A, B, C in that
      // order.
      foreach (var tt in transforms)
      {
        foreach (var t in tt.CompoundTransforms)
        {
          // Fragments are duplicated, so the output does not hold the same fragment objects as the
          // input transforms.
          transform.CompoundTransforms.Add(t.Duplicate());
        }
      }

      // The fragment list was changed after construction, so any cached data derived from the old,
      // empty list is cleared before output.
      transform.ClearCaches();
      DA.SetData(0, transform);
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.primary; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{CA80054A-CDE0-4f69-A132-10502B24866D}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return XformComponents.Properties.Resources.CompoundTransformation_24x24;
      }
    }
  }
}
