/*
 * Finds the Tekla assembly that a model object belongs to and lists what an assembly contains. It
 * can list the direct sub-assemblies and secondaries, or it can walk the whole assembly tree and
 * collect every part once.
 */
using System.Collections.Generic;
using System.Linq;
using Tekla.Structures.Model;
using Assembly = Tekla.Structures.Model.Assembly;

namespace AllaTo.Tools
{
	public class AssemblyHelper
	{
		public static Assembly GetAssembly(ModelObject mo)
		{
			// Stays null when mo is neither an assembly nor assemblable, and also when mo is null,
			// because the is tests fail on null.
			Assembly ass = null;
			if (mo is Assembly)
			{
				ass = (mo as Assembly);
			}
			else if (mo is IAssemblable)
			{
				ass = (mo as IAssemblable).GetAssembly();
			}
			return ass;
		}
		public static IList<ModelObject> GetAssemblySecondaries(Assembly ass)
		{
			// Sub-assemblies come first, then secondaries. The main part is not included.
			return ass.GetSubAssemblies().ToArray().Concat(ass.GetSecondaries().ToArray()).Cast<ModelObject>().ToList();
		}
		public static IList<ModelObject> GetAssemblyParts(Assembly ass)
		{
			var dict = GetAssemblyPartsRecursive(ass);
			return dict.Values.ToList();
		}
		private static Dictionary<Tekla.Structures.Identifier, ModelObject> GetAssemblyPartsRecursive(Assembly ass)
		{
			// Keyed by identifier, so a part reached twice is kept once and a later entry replaces
			// an earlier one.
			var ret = new Dictionary<Tekla.Structures.Identifier, ModelObject>();
			if (!ass.Identifier.IsValid())
			{
				// An assembly with an invalid identifier gives an empty result, which also stops
				// the recursion below it.
				return ret;
			}

			var mainPart = ass.GetMainPart();
			if (mainPart != null)
			{
				ret[mainPart.Identifier] = mainPart;
			}
			foreach (ModelObject sec in ass.GetSecondaries())
			{
				if (sec != null)
				{
					ret[sec.Identifier] = sec;
				}
			}
			foreach (var subAss in ass.GetSubAssemblies())
			{
				foreach (var sec in GetAssemblyPartsRecursive(subAss as Assembly))
				{
					ret[sec.Key] = sec.Value;
				}
			}
			return ret;
		}
	}
}
