/*
 * A persistent Grasshopper point input whose values can be picked in Tekla and converted into
 * Rhino points. Because the stored values are ordinary GH_Point items, saving and loading are left
 * to the base class. The singular prompt picks one point; the plural prompt picks polygon
 * vertices.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using AllaTo.Tools;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model.UI;
using Point = Tekla.Structures.Geometry3d.Point;

namespace AllaTo.Types
{

	public class TeklaPointInputParam : GH_PersistentParam<GH_Point>
	{

		public TeklaPointInputParam(GH_InstanceDescription tag) : base(tag)
		{
		}

		public TeklaPointInputParam(GH_InstanceDescription tag, GH_ParamAccess access) : this(tag) => Access = access;

		protected override GH_GetterResult Prompt_Singular(ref GH_Point value)
		{
			IEnumerable<Point> points = PickerHelper.GetPointsFromTekla(this, Picker.PickPointEnum.PICK_ONE_POINT);
			if (points == null || !points.Any())
			{
				return GH_GetterResult.cancel;
			}
			// Only the first picked point is used, converted from Tekla's geometry type into a
			// Rhino point by Geometry.GetRhinoPoint.
			value = new GH_Point(Geometry.GetRhinoPoint(points.FirstOrDefault()));
			return GH_GetterResult.success;
		}

		protected override GH_GetterResult Prompt_Plural(ref List<GH_Point> values)
		{
			// Polygon pick mode, so the returned points are the picked vertices, each converted
			// separately below.
			IEnumerable<Point> points = PickerHelper.GetPointsFromTekla(this, Picker.PickPointEnum.PICK_POLYGON);
			if (points == null || !points.Any())
			{
				return GH_GetterResult.cancel;
			}
			values = points.Select(p => new GH_Point(Geometry.GetRhinoPoint(p))).ToList();
			return GH_GetterResult.success;
		}

		/// <summary>
		/// Fixed GUID by which Grasshopper recognises this parameter in saved definitions; changing
		/// it breaks loading.
		/// </summary>
		public override Guid ComponentGuid => new Guid("89fbff71-8c0a-4e9e-85d4-3f83eedf09a6");
		protected override Bitmap Icon => Properties.Resources.IconPoint;
	}
}
