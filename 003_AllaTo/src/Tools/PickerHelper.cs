/*
 * Extension methods that run the model's interactive picker for a Grasshopper parameter, with a
 * prompt built from the parameter's name. Each pick method turns an ApplicationException from the
 * picker into null, and callers read null as the user interrupting. GetPointGroupsFromTekla uses
 * that null to end its loop.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Grasshopper.Kernel;
using Tekla.Structures.Geometry3d;
using Tekla.Structures.Model;
using Tekla.Structures.Model.UI;

namespace AllaTo.Tools
{
    /// <summary>
    /// Picks objects and points in the model for a parameter. A pick that the user interrupts gives null.
    /// </summary>
    public static class PickerHelper
    {
        static string Prompt(IGH_Param param) => "Pick for " + param.Name;

        public static IEnumerable<ModelObject> GetModelObjectsFromTekla(this IGH_Param param, Picker.PickObjectEnum type)
        {
            // A single pick that returns no object also gives null, not an empty sequence.
            try { var o = new Picker().PickObject(type, Prompt(param)); return o == null ? null : new[] { o }; }
            catch (ApplicationException) { return null; }
        }

        public static IEnumerable<ModelObject> GetModelObjectsFromTekla(this IGH_Param param, Picker.PickObjectsEnum type)
        {
            // The picked items are copied into a list, so the picker's enumerator is fully read
            // before returning.
            try { return new Picker().PickObjects(type, Prompt(param)).Cast<ModelObject>().ToList(); }
            catch (ApplicationException) { return null; }
        }

        public static IList<Point> GetPointsFromTekla(this IGH_Param param, Picker.PickPointEnum type)
        {
            try { return new Picker().PickPoints(type, Prompt(param)).Cast<Point>().ToList(); }
            catch (ApplicationException) { return null; }
        }

        /// <summary>Picks point groups one after another until the user interrupts.</summary>
        public static IList<IList<Point>> GetPointGroupsFromTekla(this IGH_Param param, Picker.PickPointEnum type)
        {
            // Each completed pick adds one group and the first interruption ends the loop, so
            // interrupting at once gives an empty list rather than null.
            var groups = new List<IList<Point>>();
            IList<Point> group;
            while ((group = GetPointsFromTekla(param, type)) != null) groups.Add(group);
            return groups;
        }
    }
}
