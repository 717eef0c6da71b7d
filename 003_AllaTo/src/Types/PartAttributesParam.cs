/*
 * Grasshopper parameter for PartAttributes values, whose items are created as PartAttributesGoo.
 */
using System;
using Grasshopper.Kernel;
using Rhino.Geometry;
using Grasshopper.Kernel.Types;
using AllaTo.Properties;

namespace AllaTo.Types
{
	public class PartAttributesParam : GH_Param<GH_Goo<PartAttributes>>
	{
		public PartAttributesParam(IGH_InstanceDescription tag) : base(tag)
		{
		}
		public PartAttributesParam(IGH_InstanceDescription tag, GH_ParamAccess access) : base(tag, access)
		{
		}

		protected override GH_Goo<PartAttributes> InstantiateT()
		{
			return new PartAttributesGoo();
		}

		/// <summary>
		/// Grasshopper finds this parameter in saved definitions by this GUID, so changing it
		/// breaks existing files.
		/// </summary>
		public override Guid ComponentGuid => new Guid("8223a6ba-57e4-43f2-8f1e-d1ad94847a36");

		protected override System.Drawing.Bitmap Icon
		{
			get
			{
				return Resources.IconAttributes;
			}
		}
	}
}
