/*
 * Solver input shared by reinforcement, holding father objects and lists of rebar, hook and cover
 * attributes.
 */
using System.Collections.Generic;
using AllaTo.Types;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    public interface IReinforcementSolverInput : ISolverInput
    {
        IList<ModelObject> FatherObjects { get; set; }

        IList<RebarAttributes> RebarAttributes { get; set; }

        IList<HookAttributes> HookAttributes { get; set; }

        IList<CoverAttributes> CoverAttributes { get; set; }
    }
}
