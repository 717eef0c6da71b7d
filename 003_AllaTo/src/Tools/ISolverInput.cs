using System;
using System.Collections.Generic;
using Tekla.Structures.Model;

namespace AllaTo.Tools
{
    /// <summary>
    /// Contract every solver input meets so that model objects can be created and then modified in
    /// place.
    /// </summary>
    public interface ISolverInput
    {
        /// <summary>
        /// Access to objects that are created for this input.
        /// </summary>
        IList<ModelObject> ModelObjects { get; set; }

        int Count { get; }

        bool AlwaysRegenerate { get; }

        Type GetModelObjectType();

        ModelObject NewModelObject();

        /// <summary>
        /// Returns false on failure and reports the reasons in the error messages. The token allows
        /// the work to be cancelled.
        /// </summary>
        bool ModifyObjects(IList<ModelObject> modelObjects, out List<string> errorMessages, System.Threading.CancellationToken token);
    }
}
