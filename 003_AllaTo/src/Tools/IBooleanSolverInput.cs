/*
 * Solver input for boolean operations, holding the father objects they apply to.
 */
using System.Collections.Generic;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    public interface IBooleanSolverInput : ISolverInput
    {
        IList<ModelObject> FatherObjects { get; set; }
    }
}
