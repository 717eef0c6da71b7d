/*
 * Solver input for placing components, with the catalog item, attribute files and attributes,
 * positions, point groups, main objects, secondary object groups and component inputs on top of
 * the ISolverInput members.
 */
using System.Collections.Generic;
using Tekla.Structures.Catalogs;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    public interface IBaseComponentSolverInput : ISolverInput
    {
        ComponentItem Item { get; set; }

        IList<string> AttributeFiles { get; set; }

        IList<Attributes> Attributes { get; set; }

        IList<Position> Positions { get; set; }

        IList<List<Point>> PointGroups { get; set; }

        IList<ModelObject> MainObjects { get; set; }

        IList<List<ModelObject>> SecondaryObjectGroups { get; set; }

        IList<ComponentInput> ComponentInputs { get; set; }
    }
}
