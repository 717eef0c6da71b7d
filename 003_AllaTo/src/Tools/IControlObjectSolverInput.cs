/*
 * Solver input for control objects, adding lists of colors and line types.
 */
using System.Collections.Generic;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    public interface IControlObjectSolverInput : ISolverInput
    {
        List<ControlObjectColorEnum> Colors { get; set; }

        List<ControlObjectLineType> LineTypes { get; set; }
    }
}
