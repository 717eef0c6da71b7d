/*
 * Solver input for bolt groups, holding main and secondary parts, attribute files, attributes and
 * planes.
 */
using System.Collections.Generic;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    public interface IBoltGroupSolverInput : ISolverInput
    {
        IList<Part> MainObjects { get; set; }

        IList<List<Part>> SecondaryObjects { get; set; }

        IList<string> AttributeFiles { get; set; }

        IList<Attributes> Attributes { get; set; }

        IList<Plane> Planes { get; set; }
    }
}
