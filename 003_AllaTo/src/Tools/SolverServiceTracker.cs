/*
 * Keeps one static set of component solver services and answers whether any of them is running an
 * async solver, optionally leaving out the child components of a given component.
 */
using System.Collections.Generic;
using System.Linq;
using AllaTo.Components;

namespace AllaTo.Tools
{
    static class SolverServiceTracker
    {
        static SolverServiceTracker()
        {
            ComponentSolverServices = new HashSet<ComponentSolverService>();
        }

        public static HashSet<ComponentSolverService> ComponentSolverServices { get; private set; }

        public static bool AddSolverService(ComponentSolverService service)
        {
            return ComponentSolverServices.Add(service);
        }

        public static bool RemoveSolverService(ComponentSolverService service)
        {
            return ComponentSolverServices.Remove(service);
        }

        public static bool AsyncSolversAreRunning()
        {
            return ComponentSolverServices
               .Where(s => s.IsSolvingAsync)
               .ToList()
               .Any();
        }
        /// <summary>
        /// A service whose component is one of the given component's child model object components
        /// is ignored, so only async work elsewhere counts.
        /// </summary>
        public static bool AsyncSolversAreRunningExceptChildren(CreateModelObjectComponent component)
        {
            HashSet<CreateModelObjectComponent> children = component.Relationships.ChildModelObjectComponents;
            return ComponentSolverServices
               .Any(s => s.IsSolvingAsync && !children.Contains(s.Component));
        }
    }
}
