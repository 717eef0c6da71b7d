/*
 * Extends the reinforcement solver input with start and end points, group attributes and stirrup
 * type overrides for rebar groups.
 */
using System.Collections.Generic;
using AllaTo.Types;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    public interface IBaseRebarGroupSolverInput : IReinforcementSolverInput, ISolverInput
    {
        IList<Point> StartPoints { get; set; }

        IList<Point> EndPoints { get; set; }

        IList<RebarGroupAttributes> GroupAttributes { get; set; }

        IList<RebarGroup.RebarGroupStirrupTypeEnum> GroupStirrupTypeOverrides { get; set; }
    }
}
