/*
 * Wraps a Tekla ContourPlate as Grasshopper goo, holding the plate by reference, reporting itself
 * valid even when empty, and naming itself after the plate's runtime type.
 */
using Grasshopper.Kernel;
using Grasshopper.Kernel.Types;
using Tekla.Structures.Model;
using AllaTo.Tools;

namespace AllaTo.Types
{
	public class TeklaPlateGoo : GH_Goo<ContourPlate>
	{
		public TeklaPlateGoo()
		{
		}

		public TeklaPlateGoo(ContourPlate beam) : base(beam)
		{
			Value = beam;
		}

		public override IGH_Goo Duplicate()
		{
			// Copies the wrapper only; both wrappers share the same ContourPlate instance.
			return new TeklaPlateGoo(Value);
		}

		public override bool IsValid => true;

		public override string ToString()
		{
			return Value == null ? "No value" : Value.ToString();
		}

		public override string TypeDescription => Value == null ? typeof(ContourPlate).ToString() : Value.GetType().ToString();

		public override string TypeName => Value == null ? typeof(ContourPlate).ToString() : Value.GetType().ToString();
	}
}
