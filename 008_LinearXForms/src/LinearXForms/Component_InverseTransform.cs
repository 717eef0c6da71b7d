/*
 * Outputs the inverse of a single input transform, as computed by GH_Transform.GetInverse. When no
 * transform arrives it returns early and sets nothing.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;

namespace LinearXForms
{
  public class Component_InverseTransform : GH_Component
  {
    public Component_InverseTransform()
      : base("逆变换", "Inverse", "反相一个变换", "变换", "实用")
    {
    }

    protected override void RegisterInputParams(GH_InputParamManager pManager)
    {
      pManager.AddTransformParameter("变换", "T", "要反相的变换", GH_ParamAccess.item);
    }

    protected override void RegisterOutputParams(GH_OutputParamManager pManager)
    {
      pManager.AddTransformParameter("变换", "T", "已反相的变换", GH_ParamAccess.item);
    }

    protected override void SolveInstance(IGH_DataAccess DA)
    {
      GH_Transform xform = null;
      if (!DA.GetData(0, ref xform))
        return;

      // The inversion is done by GH_Transform itself, so this component only passes data in and
      // out.
      GH_Transform output = xform.GetInverse();
      DA.SetData(0, output);
    }

    public override GH_Exposure Exposure
    {
      get { return GH_Exposure.secondary; }
    }

    public override Guid ComponentGuid
    {
      get { return new Guid("{51F61166-7202-45aa-9126-3D83055B269E}"); }
    }

    protected override System.Drawing.Bitmap Icon
    {
      get
      {
        return XformComponents.Properties.Resources.InverseTransform_24x24;
      }
    }
  }
}
