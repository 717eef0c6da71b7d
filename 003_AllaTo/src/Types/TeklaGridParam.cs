/*
 * Wraps Tekla Grid and Beam model objects as Grasshopper goo so components can pass them along,
 * and declares a plain parameter that carries the grid wrapper. Both wrappers hold the Tekla
 * object by reference, report themselves valid unconditionally, and name themselves after the
 * wrapped object's runtime type, falling back to the declared Tekla type when empty.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model;
using AllaTo.Tools;

namespace AllaTo.Types
{
	public class TeklaGridGoo : GH_Goo<Grid>
	{
		public TeklaGridGoo()
		{
		}

		public TeklaGridGoo(Grid grid) : base(grid)
		{
			Value = grid;
		}

		public override IGH_Goo Duplicate()
		{
			// Only the wrapper is new; the copy points at the same Grid instance, so changes made
			// through either are seen by both.
			return new TeklaGridGoo(Value);
		}

		/// <summary>
		/// True even when Value is null, so an empty wrapper passes Grasshopper's validity checks.
		/// </summary>
		public override bool IsValid => true;

		public override string ToString()
		{
			return Value == null ? "No value" : Value.ToString();
		}

		public override string TypeDescription => Value == null ? typeof(Grid).ToString() : Value.GetType().ToString();

		public override string TypeName => Value == null ? typeof(Grid).ToString() : Value.GetType().ToString();
	}

	public class TeklaBeamGoo : GH_Goo<Beam>
	{
		public TeklaBeamGoo()
		{
		}

		public TeklaBeamGoo(Beam beam) : base(beam)
		{
			Value = beam;
		}

		public override IGH_Goo Duplicate()
		{
			return new TeklaBeamGoo(Value);
		}

		public override bool IsValid => true;

		public override string ToString()
		{
			return Value == null ? "No value" : Value.ToString();
		}

		public override string TypeDescription => Value == null ? typeof(Beam).ToString() : Value.GetType().ToString();

		public override string TypeName => Value == null ? typeof(Beam).ToString() : Value.GetType().ToString();
	}

	public class TeklaGridParam : GH_Param<TeklaGridGoo>
	{

		public TeklaGridParam(IGH_InstanceDescription tag) : base(tag)
		{
		}

		public TeklaGridParam(IGH_InstanceDescription tag, GH_ParamAccess access) : base(tag, access)
		{
		}

		/// <summary>
		/// Grasshopper identifies this parameter type in saved definitions by this GUID, so it must
		/// stay fixed.
		/// </summary>
		public override Guid ComponentGuid => new Guid("71f3216d-9aac-4119-95d2-64ba002e8a20");
	}
}
