/*
 * Walks the document breadth-first from one component: along input sources to find parents, or
 * along output recipients to find children. It records every CreateModelObjectComponent reached at
 * any depth. Both sets stay empty until UpdateParents or UpdateChildren is called, and each call
 * replaces its set with the result of a fresh walk.
 */
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel;
using AllaTo.Components;

namespace AllaTo.Tools
{
    /// <summary>
    /// Finds the object-creating components upstream (parents) and downstream (children) of a component
    /// through the wires of the document.
    /// </summary>
    internal class RelationshipTracker
    {
        readonly CreateModelObjectComponent _component;

        public HashSet<CreateModelObjectComponent> ParentModelObjectComponents { get; private set; } = new HashSet<CreateModelObjectComponent>();
        public HashSet<CreateModelObjectComponent> ChildModelObjectComponents { get; private set; } = new HashSet<CreateModelObjectComponent>();

        public RelationshipTracker(CreateModelObjectComponent component) { _component = component; }

        public void UpdateParents() => ParentModelObjectComponents = Walk(true);
        public void UpdateChildren() => ChildModelObjectComponents = Walk(false);

        // Follows the wires from object to object, collecting the object-creating components.
        HashSet<CreateModelObjectComponent> Walk(bool upstream)
        {
            var found = new HashSet<CreateModelObjectComponent>();
            // The start component is marked as seen first, so wires that loop back to it end there
            // and it never lists itself.
            var seen = new HashSet<IGH_DocumentObject> { _component };
            var queue = new Queue<IGH_DocumentObject>(new[] { _component });
            while (queue.Count > 0)
            {
                var obj = queue.Dequeue();
                // A component contributes the wires of all its inputs or outputs, and a standalone
                // parameter contributes its own wires. Any other object ends that branch.
                var ends = obj is IGH_Component c ? (upstream ? c.Params.Input : c.Params.Output).SelectMany(p => upstream ? p.Sources : p.Recipients)
                    : obj is IGH_Param p1 ? (upstream ? p1.Sources : p1.Recipients) : Enumerable.Empty<IGH_Param>();
                foreach (var param in ends.ToList())
                {
                    // A parameter owned by a component is replaced by that component through its
                    // top-level attributes; a floating parameter stands for itself.
                    var owner = param.Attributes?.GetTopLevel?.DocObject ?? param;
                    // HashSet.Add returns false for an object already reached, which ends cycles
                    // and enqueues each object once.
                    if (!seen.Add(owner)) continue;
                    if (owner is CreateModelObjectComponent m) found.Add(m);
                    // Object-creating components are still enqueued, so the walk passes through
                    // them to the components further along.
                    queue.Enqueue(owner);
                }
            }
            return found;
        }
    }
}
