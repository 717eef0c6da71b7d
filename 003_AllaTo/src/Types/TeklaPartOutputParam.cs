/*
 * Wraps Tekla Part and PolyBeam objects as Grasshopper goo and declares one plain, non-persistent
 * parameter for each wrapper, so components can pass these objects from outputs to inputs. The
 * wrappers hold the Tekla object by reference, report themselves valid unconditionally, and take
 * their type name from the wrapped object's runtime type. Neither parameter offers picking in
 * Tekla.
 */
using System;
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model;
using AllaTo.Tools;

namespace AllaTo.Types
{
	public class TeklaPartGoo : GH_Goo<Part>
	{
		public TeklaPartGoo()
		{
		}

		public TeklaPartGoo(Part part) : base(part)
		{
			Value = part;
		}

		public override IGH_Goo Duplicate()
		{
			// A new wrapper around the same Part reference; the Tekla object itself is not cloned.
			return new TeklaPartGoo(Value);
		}

		/// <summary>
		/// True even when Value is null, so downstream validity checks do not reject an empty
		/// wrapper.
		/// </summary>
		public override bool IsValid => true;

		public override string ToString()
		{
			return Value == null ? "No value" : Value.ToString();
		}

		/// <summary>
		/// The runtime type wins: a wrapper holding a Beam reports Tekla.Structures.Model.Beam
		/// rather than Part.
		/// </summary>
		public override string TypeDescription => Value == null ? typeof(Part).ToString() : Value.GetType().ToString();

		public override string TypeName => Value == null ? typeof(Part).ToString() : Value.GetType().ToString();
	}

	public class TeklaPolyBeamGoo : GH_Goo<PolyBeam>
	{
		public TeklaPolyBeamGoo()
		{
		}

		public TeklaPolyBeamGoo(PolyBeam beam) : base(beam)
		{
			Value = beam;
		}

		public override IGH_Goo Duplicate()
		{
			return new TeklaPolyBeamGoo(Value);
		}

		public override bool IsValid => true;

		public override string ToString()
		{
			return Value == null ? "No value" : Value.ToString();
		}

		/// <summary>
		/// Falls back to PolyBeam's full type name only when no object is held.
		/// </summary>
		public override string TypeDescription => Value == null ? typeof(PolyBeam).ToString() : Value.GetType().ToString();

		public override string TypeName => Value == null ? typeof(PolyBeam).ToString() : Value.GetType().ToString();
	}

	public class TeklaPartParam : GH_Param<TeklaPartGoo>
	{

		public TeklaPartParam(IGH_InstanceDescription tag) : base(tag)
		{
		}

		public TeklaPartParam(IGH_InstanceDescription tag, GH_ParamAccess access) : base(tag, access)
		{
		}

		/// <summary>
		/// Each parameter has its own fixed GUID, which Grasshopper uses to recreate it from saved
		/// definitions.
		/// </summary>
		public override Guid ComponentGuid => new Guid("cbdcb6c3-4f69-4ed3-ac4b-ae0952031b9f");
	}

	public class TeklaPolyBeamParam : GH_Param<TeklaPolyBeamGoo>
	{
		public TeklaPolyBeamParam(IGH_InstanceDescription tag) : base(tag)
		{
		}

		public TeklaPolyBeamParam(IGH_InstanceDescription tag, GH_ParamAccess access) : base(tag, access)
		{
		}

		public override Guid ComponentGuid => new Guid("5035b1a1-619f-4734-ba04-aaf9e76a49d2");
	}

}
