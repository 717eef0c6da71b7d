/*
 * Solver input shared by part creation, holding profiles, part attributes, positions, numbering
 * and deforming attributes.
 */
using System.Collections.Generic;
using AllaTo.Types;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    public interface IPartSolverInput : ISolverInput
    {
        IList<string> Profiles { get; set; }

        IList<PartAttributes> PartAttributes { get; set; }

        /// <summary>
        /// A single value held next to the PartAttributes list rather than one entry per item.
        /// </summary>
        PartAttributes DefaultPartAttributes { get; set; }

        IList<Position> Positions { get; set; }

        IList<NumberingAttributes> NumberingAttributes { get; set; }

        IList<DeformingAttributes> DeformingAttributes { get; set; }
    }
}
